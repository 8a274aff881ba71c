// Stand-in for Veldevik.Common.StringConsts of the Veldevik library: the captions of the debugger
// windows and dialogs.
namespace Veldevik.Common
{
    public static class StringConsts
    {
        public static string CopyCaption = "Copy";
        public static string CopyValueCaption = "Copy Value";
        public static string ClearAllCaption = "Clear All";
        public static string DebugCaption = "Debug";
        public static string GeneralCaption = "General";
        public static string AddToWatchCaption = "Add to Watch";
        public static string AddWatchCaption = "Add Watch";
        public static string EditWatchCaption = "Edit Watch";
        public static string DeleteWatchCaption = "Delete Watch";
        public static string EvaluateDlgCaption = "Evaluate Expression";
        public static string EvaluateCaptionEvaluateDlg = "&Evaluate";
        public static string AddWatchCaptionEvaluateDlg = "&Add Watch";
        public static string CloseCaptionEvaluateDlg = "&Close";
        public static string WatchDlgCaption = "Watch";
        public static string ExpressionCaptionWatchDlg = "Expression:";
        public static string OKCaptionWatchDlg = "OK";
        public static string CancelCaptionWatchDlg = "Cancel";
    }
}
