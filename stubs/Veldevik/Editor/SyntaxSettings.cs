// Stand-in for Veldevik.Editor.Dialogs.SyntaxSettings (Veldevik library): the editor options
// (font, tabs, gutter, line numbers), kept in an XML file.
using System;
using System.Drawing;
using System.IO;
using System.Xml.Serialization;

namespace Veldevik.Editor.Dialogs
{
    [Serializable]
    public class SyntaxSettings
    {
        public string FontName { get; set; } = FontFamily.GenericMonospace.Name;

        public float FontSize { get; set; } = 9f;

        public int TabSize { get; set; } = 4;

        public bool ShowGutter { get; set; } = true;

        public bool ShowLineNumbers { get; set; } = true;

        public bool WordWrap { get; set; }

        public static SyntaxSettings CreateDefaultSettings()
        {
            return new SyntaxSettings();
        }

        public void LoadFile(string fileName)
        {
            using (var stream = File.OpenRead(fileName))
                Assign((SyntaxSettings)new XmlSerializer(typeof(SyntaxSettings)).Deserialize(stream));
        }

        public void SaveFile(string fileName)
        {
            using (var stream = File.Create(fileName))
                new XmlSerializer(typeof(SyntaxSettings)).Serialize(stream, this);
        }

        public void Assign(SyntaxSettings source)
        {
            FontName = source.FontName;
            FontSize = source.FontSize;
            TabSize = source.TabSize;
            ShowGutter = source.ShowGutter;
            ShowLineNumbers = source.ShowLineNumbers;
            WordWrap = source.WordWrap;
        }

        /// <summary>Gives an editor these settings.</summary>
        public void ApplyTo(SyntaxEdit edit)
        {
            edit.Font = new Font(FontName, FontSize);
            edit.WordWrap = WordWrap;
            edit.Gutter.Visible = ShowGutter;
        }
    }
}
