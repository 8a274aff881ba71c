/*
 * Holds an image list and a function mapping each SymbolKind to an index in it, both set once in
 * the constructor, so a caller can pick the image for a symbol kind.
 */
using Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion;
using System;
using System.Windows.Forms;

namespace Veldevik.Scripter.Debugger.UI.Evaluation.CodeCompletion
{
    public class CodeCompletionPopupConfiguration
    {
        public CodeCompletionPopupConfiguration(ImageList imageList, Func<SymbolKind, int> getImageIndexFunc)
        {
            ImageList = imageList;
            GetImageListIndexFunc = getImageIndexFunc;
        }

        public ImageList ImageList { get; private set; }
        public Func<SymbolKind, int> GetImageListIndexFunc { get; private set; }
    }
}
