using System;
using System.Drawing;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Hands out bar colours one after another from a fixed palette, starting over at the end.
    /// </summary>
    [Serializable]
    public class ColorCycler
    {
        private static readonly Color[] Palette = new Color[]
        {
            Color.RoyalBlue, Color.SeaGreen, Color.DarkOrange, Color.MediumOrchid, Color.Firebrick,
            Color.Teal, Color.Goldenrod, Color.SteelBlue, Color.OliveDrab, Color.IndianRed,
            Color.SlateBlue, Color.DarkCyan
        };

        private int m_Index;

        public ColorCycler()
        {
            Reset();
        }

        /// <summary>Starts again with the first colour.</summary>
        public void Reset()
        {
            m_Index = 0;
        }

        /// <summary>The next colour of the palette.</summary>
        public Color NextColor()
        {
            Color c = Palette[m_Index % Palette.Length];
            m_Index = (m_Index + 1) % Palette.Length;
            return c;
        }

        public int Count
        {
            get { return Palette.Length; }
        }
    }
}
