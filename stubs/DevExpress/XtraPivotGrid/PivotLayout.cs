// Stand-in for the DevExpress pivot grid's saved layouts (DevExpress WinForms): the fields (area, order,
// visibility, summary, format, filter, appearance) and the open/closed groups, written as XML to a stream.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using DevExpress.Data.PivotGrid;
using DevExpress.Utils;

namespace DevExpress.XtraPivotGrid
{
    internal static class PivotLayout
    {
        private static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;

        public static void Save(PivotGridControl grid, bool collapseAll, IEnumerable<string> toggledGroups, Stream stream)
        {
            var root = new XElement("PivotGridLayout", new XAttribute("CollapseAll", collapseAll));
            foreach (var key in toggledGroups) root.Add(new XElement("Toggled", key));
            foreach (var field in grid.Fields)
            {
                var element = new XElement("Field",
                    new XAttribute("FieldName", field.FieldName ?? ""),
                    new XAttribute("Name", field.Name ?? ""),
                    new XAttribute("Caption", field.Caption ?? ""),
                    new XAttribute("Area", field.Area),
                    new XAttribute("AreaIndex", field.AreaIndex),
                    new XAttribute("Visible", field.Visible),
                    new XAttribute("SummaryType", field.SummaryType),
                    new XAttribute("FormatType", field.CellFormat.FormatType),
                    new XAttribute("FormatString", field.CellFormat.FormatString ?? ""),
                    new XAttribute("ShowInCustomizationForm", field.Options.ShowInCustomizationForm),
                    new XAttribute("FilterType", field.FilterValues.FilterType));
                if (field.SummaryFilter.StartValue != null) element.Add(new XAttribute("SummaryStart", field.SummaryFilter.StartValue.Value.ToString(Invariant)));
                if (field.SummaryFilter.EndValue != null) element.Add(new XAttribute("SummaryEnd", field.SummaryFilter.EndValue.Value.ToString(Invariant)));
                foreach (var value in field.FilterValues.Values) element.Add(new XElement("FilterValue", value));
                AddAppearance(element, "Cell", field.Appearance.Cell);
                AddAppearance(element, "CellTotal", field.Appearance.CellTotal);
                AddAppearance(element, "CellGrandTotal", field.Appearance.CellGrandTotal);
                AddAppearance(element, "Value", field.Appearance.Value);
                root.Add(element);
            }
            using (var writer = XmlWriter.Create(stream, new XmlWriterSettings { CloseOutput = false, Indent = true }))
                new XDocument(root).Save(writer);
        }

        private static void AddAppearance(XElement field, string name, AppearanceObject appearance)
        {
            field.Add(new XElement("Appearance",
                new XAttribute("Element", name),
                new XAttribute("BackColor", appearance.BackColor.ToArgb()),
                new XAttribute("UseBackColor", appearance.Options.UseBackColor),
                new XAttribute("HAlignment", appearance.TextOptions.HAlignment),
                new XAttribute("Trimming", appearance.TextOptions.Trimming),
                new XAttribute("UseTextOptions", appearance.Options.UseTextOptions)));
        }

        /// <summary>Replaces the grid's fields by the saved ones; returns the toggled groups.</summary>
        public static List<string> Restore(PivotGridControl grid, Stream stream, out bool collapseAll)
        {
            XDocument document;
            using (var reader = XmlReader.Create(stream, new XmlReaderSettings { CloseInput = false }))
                document = XDocument.Load(reader);
            var root = document.Root;
            // Only XML whose root is PivotGridLayout is accepted here, so a layout saved by
            // DevExpress's own SaveLayoutToStream, whose root element is named differently, throws
            // InvalidDataException in this stub.
            if (root == null || root.Name != "PivotGridLayout") throw new InvalidDataException("Not a pivot grid layout.");
            collapseAll = (bool?)root.Attribute("CollapseAll") ?? false;
            grid.Fields.Clear();
            foreach (var element in root.Elements("Field"))
            {
                var field = new PivotGridField((string)element.Attribute("FieldName"), Parse<PivotArea>(element, "Area"))
                {
                    Name = (string)element.Attribute("Name") ?? "",
                };
                grid.Fields.Add(field);
                field.Caption = (string)element.Attribute("Caption") ?? "";
                field.AreaIndex = (int?)element.Attribute("AreaIndex") ?? -1;
                field.Visible = (bool?)element.Attribute("Visible") ?? true;
                field.SummaryType = Parse<PivotSummaryType>(element, "SummaryType");
                field.CellFormat.FormatType = Parse<FormatType>(element, "FormatType");
                field.CellFormat.FormatString = (string)element.Attribute("FormatString") ?? "";
                field.Options.ShowInCustomizationForm = (bool?)element.Attribute("ShowInCustomizationForm") ?? true;
                field.FilterValues.FilterType = Parse<PivotFilterType>(element, "FilterType");
                foreach (var value in element.Elements("FilterValue")) field.FilterValues.Add(value.Value);
                var start = (string)element.Attribute("SummaryStart");
                var end = (string)element.Attribute("SummaryEnd");
                if (start != null) field.SummaryFilter.StartValue = double.Parse(start, Invariant);
                if (end != null) field.SummaryFilter.EndValue = double.Parse(end, Invariant);
                foreach (var appearance in element.Elements("Appearance"))
                {
                    AppearanceObject target;
                    switch ((string)appearance.Attribute("Element"))
                    {
                        case "Cell": target = field.Appearance.Cell; break;
                        case "CellTotal": target = field.Appearance.CellTotal; break;
                        case "CellGrandTotal": target = field.Appearance.CellGrandTotal; break;
                        default: target = field.Appearance.Value; break;
                    }
                    int argb = (int?)appearance.Attribute("BackColor") ?? 0;
                    target.BackColor = argb == 0 ? Color.Empty : Color.FromArgb(argb);
                    target.Options.UseBackColor = (bool?)appearance.Attribute("UseBackColor") ?? false;
                    target.TextOptions.HAlignment = Parse<HorzAlignment>(appearance, "HAlignment");
                    target.TextOptions.Trimming = Parse<Trimming>(appearance, "Trimming");
                    target.Options.UseTextOptions = (bool?)appearance.Attribute("UseTextOptions") ?? false;
                }
            }
            return root.Elements("Toggled").Select(e => e.Value).ToList();
        }

        private static T Parse<T>(XElement element, string attribute) where T : struct
        {
            T value;
            var text = (string)element.Attribute(attribute);
            return text != null && Enum.TryParse(text, out value) ? value : default(T);
        }
    }
}
