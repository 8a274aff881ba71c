/*
 * Static entry point for data tips: Show returns a new popup that starts evaluating at once, and
 * DefaultPainter holds one shared painter that popups fall back to when their parameters carry no
 * custom painter.
 */
using Veldevik.Scripter.Debugger.UI.DataTips.Painting;

namespace Veldevik.Scripter.Debugger.UI.DataTips
{
    public class DataTip
    {
        private static DataTipPainter defaultPainter;

        public static DataTipPainter DefaultPainter
        {
            get
            {
                if(defaultPainter == null)
                {
                    defaultPainter = new DataTipPainter();
                }
                return defaultPainter;
            }
            set
            {
                // Replacing the painter disposes the previous one, so it must not be used after
                // this. Assigning null makes the next get create a fresh instance.
                if(defaultPainter == value)
                    return;

                if(defaultPainter != null)
                    defaultPainter.Dispose();

                defaultPainter = value;
            }
        }

        public static IDataTip Show(DataTipShowParameters parameters)
        {
            return new DataTipPopup(parameters);
        }
    }
}
