// Stand-in for the Elegant.Ui ribbon library: themes (skin manager), saved control state, DPI
// settings, form frame skinning, theme selector, context menu extender and message box.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    public enum EmbeddedTheme
    {
        Office2007Blue, Office2007Black, Office2007Silver,
        Office2010Blue, Office2010Black, Office2010Silver,
        Office2013AzureWhite, Office2013AzureLightGrey, Office2013AzureDarkGrey,
        Office2013GreenWhite, Office2013GreenLightGrey, Office2013GreenDarkGrey,
        Office2013OrangeWhite, Office2013OrangeLightGrey, Office2013OrangeDarkGrey,
        Office2013RedWhite, Office2013RedLightGrey, Office2013RedDarkGrey
    }

    public enum Product { Ribbon, Spreadsheet, Outlook, Word }

    /// <summary>Keeps the current visual theme; the plain controls of this stand-in draw with system colours.</summary>
    public static class SkinManager
    {
        private static EmbeddedTheme _defaultTheme = EmbeddedTheme.Office2010Blue;

        public static EmbeddedTheme DefaultTheme
        {
            get { return _defaultTheme; }
            set { _defaultTheme = value; }
        }

        public static EmbeddedTheme CurrentTheme { get; private set; } = EmbeddedTheme.Office2010Blue;

        public static void LoadEmbeddedTheme(EmbeddedTheme theme, Product product)
        {
            CurrentTheme = theme;
        }

    }

    /// <summary>Saving the ribbon's state (quick access toolbar, minimized...) between sessions.</summary>
    public static class PersistentStateManager
    {
        public static bool LoadStateAutomaticallyFromIsolatedStorageForDomain { get; set; } = true;
    }

    /// <summary>Whether the process declares itself DPI aware (nothing to do on this platform).</summary>
    public static class ProcessDpiAwareSettings
    {
        public static bool IsProcessDpiAware { get; set; }
    }

    /// <summary>Draws a form's frame in the theme; here the form keeps its system frame.</summary>
    public class FormFrameSkinner : Component
    {
        public FormFrameSkinner() { }

        public FormFrameSkinner(IContainer container)
        {
            container?.Add(this);
        }

        public Form Form { get; set; }
    }

    /// <summary>Lets the user pick a theme; the choice goes to the SkinManager.</summary>
    public class ThemeSelector : Component
    {
        public ThemeSelector() { }

        public ThemeSelector(IContainer container)
        {
            container?.Add(this);
        }

    }

    /// <summary>Gives controls a ribbon popup menu as their context menu (no control is given one by the callers).</summary>
    public class ContextMenuExtenderProvider : Component
    {
        public ContextMenuExtenderProvider() { }

        public ContextMenuExtenderProvider(IContainer container)
        {
            container?.Add(this);
        }
    }

    public enum MessageBoxButtons { OK, OKCancel, AbortRetryIgnore, YesNoCancel, YesNo, RetryCancel }

    public enum MessageBoxIcon { None, Error, Question, Exclamation, Information, Warning, Hand, Stop, Asterisk }

    /// <summary>The themed message box: the WinForms message box.</summary>
    public static class MessageBox
    {
        private static System.Windows.Forms.MessageBoxIcon ToWinForms(MessageBoxIcon icon)
        {
            switch (icon)
            {
                case MessageBoxIcon.Error: return System.Windows.Forms.MessageBoxIcon.Error;
                case MessageBoxIcon.Hand: return System.Windows.Forms.MessageBoxIcon.Hand;
                case MessageBoxIcon.Stop: return System.Windows.Forms.MessageBoxIcon.Stop;
                case MessageBoxIcon.Question: return System.Windows.Forms.MessageBoxIcon.Question;
                case MessageBoxIcon.Exclamation: return System.Windows.Forms.MessageBoxIcon.Exclamation;
                case MessageBoxIcon.Warning: return System.Windows.Forms.MessageBoxIcon.Warning;
                case MessageBoxIcon.Information: return System.Windows.Forms.MessageBoxIcon.Information;
                case MessageBoxIcon.Asterisk: return System.Windows.Forms.MessageBoxIcon.Asterisk;
                default: return System.Windows.Forms.MessageBoxIcon.None;
            }
        }

        public static DialogResult Show(string text)
        {
            return System.Windows.Forms.MessageBox.Show(text);
        }

        public static DialogResult Show(string text, string caption)
        {
            return System.Windows.Forms.MessageBox.Show(text, caption);
        }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons)
        {
            return System.Windows.Forms.MessageBox.Show(text, caption, (System.Windows.Forms.MessageBoxButtons)buttons);
        }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return System.Windows.Forms.MessageBox.Show(text, caption, (System.Windows.Forms.MessageBoxButtons)buttons, ToWinForms(icon));
        }

        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return System.Windows.Forms.MessageBox.Show(owner, text, caption, (System.Windows.Forms.MessageBoxButtons)buttons, ToWinForms(icon));
        }
    }
}
