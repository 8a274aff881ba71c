/*
 * Runs in the process that executes the scripts and passes the debugger's commands to a
 * DebuggeeController created for it, casting remoted int arguments back to enums. When a thread
 * stops, OnStopped sends a snapshot of that thread and its frames to the session. Evaluation and
 * code completion build a FrameEvaluator whose context is looked up each time it is requested, so
 * a frame is found only while the controller has a stopped thread. Results travel back as plain
 * data objects built by ToData.
 */
using System;
using System.Linq;
using System.Threading;
using Veldevik.Scripter.Debugger.ExpressionEvaluation;
using Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// The debugger's agent in the process that runs the scripts: it holds the controller the
    /// scripts report to, tells the debugger's session when a thread stops, and evaluates in the
    /// stopped frames. The debugger reaches it directly or by remoting.
    /// </summary>
    internal sealed class DebuggeeAgent : MarshalByRefObject, IScriptDebuggeeAgent, IDebuggeeListener
    {
        private readonly IScriptDebuggerSession session;

        public DebuggeeAgent(IScriptDebuggerSession session)
        {
            this.session = session;
            Controller = new DebuggeeController(this);
        }

        public DebuggeeController Controller { get; private set; }

        /// <summary>
        /// A null lease keeps this remoting object alive for the life of its application domain
        /// instead of letting it expire after idle time.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public void SetBreakpoint(string filePath, int lineNumber, bool enabled)
        {
            Controller.SetBreakpoint(filePath, lineNumber, enabled);
        }

        public void BreakAtFirstStatement()
        {
            Controller.BreakAtFirstStatement();
        }

        public void RequestBreak()
        {
            Controller.RequestBreak();
        }

        public void Resume(int stepKind)
        {
            // Step kinds cross the boundary as ints and are cast back to StepKind here.
            Controller.Resume((StepKind)stepKind);
        }

        public void SetRunToPosition(string filePath, int lineNumber)
        {
            Controller.SetRunToPosition(filePath, lineNumber);
        }

        public void Terminate()
        {
            if (ScriptDebuggee.GetThreads().Length > 0)
            {
                // The scripts still running end at their next statement; the controller stays
                // until they have left.
                Controller.Terminate();
            }
            else
            {
                // No script thread runs, so there is nothing to wait for and the agent detaches at
                // once.
                Detach();
            }
        }

        public void Detach()
        {
            Controller.Detach();
            // The global controller is cleared only if it is still this agent's controller. A
            // controller installed by another agent in the meantime stays in place.
            Interlocked.CompareExchange(ref ScriptDebuggee.Controller, null, Controller);
        }

        public ThreadSnapshot[] GetThreads()
        {
            return ScriptDebuggee.GetThreads().Select(ToSnapshot).ToArray();
        }

        public EvaluationData Evaluate(int threadId, int frameIndex, string expression, bool visualBasic, string notStoppedMessage)
        {
            // Each call creates a fresh evaluator. CancellationToken.None means the evaluation
            // cannot be cancelled from here.
            var evaluator = CreateEvaluator(threadId, frameIndex, visualBasic, notStoppedMessage);
            return ToData(evaluator.EvaluateExpression(expression, CancellationToken.None));
        }

        public EvaluationData[] EvaluateChildren(int threadId, int frameIndex, string expression, int options, bool visualBasic, string notStoppedMessage)
        {
            var evaluator = CreateEvaluator(threadId, frameIndex, visualBasic, notStoppedMessage);
            // The options int is cast back to EvaluationOptions, and each child result is
            // converted with ToData.
            return evaluator.EvaluateChildren(expression, (EvaluationOptions)options, CancellationToken.None).Select(ToData).ToArray();
        }

        public SymbolData[] GetRecommendedSymbols(int threadId, int frameIndex, string expression, int position, bool excludeKeywords, bool visualBasic)
        {
            // Completion gets an empty not-stopped message. A symbol whose documentation value is
            // null gets a null Definition and Summary.
            var completion = new ScriptCodeCompletionService(CreateEvaluator(threadId, frameIndex, visualBasic, string.Empty), new KeyConfiguration());
            return completion.GetRecommendedSymbols(expression, position, excludeKeywords)
                .Select(s => new SymbolData
                {
                    Kind = (int)s.Kind,
                    Name = s.Name,
                    Definition = s.Documentation.Value?.Definition,
                    Summary = s.Documentation.Value?.Summary,
                })
                .ToArray();
        }

        public SignatureData[] GetSignatures(int threadId, int frameIndex, string expression, int position, bool visualBasic)
        {
            var completion = new ScriptCodeCompletionService(CreateEvaluator(threadId, frameIndex, visualBasic, string.Empty), new KeyConfiguration());
            var info = completion.GetParameterInfo(expression, position);
            // When no parameter info is found, the caller gets an empty array instead of null.
            if (info == null)
                return new SignatureData[0];
            return info.Symbols.Select(s => new SignatureData
            {
                Name = s.Name,
                ReturnType = s.ReturnType,
                ParameterNames = s.Parameters.Select(p => p.Name).ToArray(),
                ParameterTypes = s.Parameters.Select(p => p.Type).ToArray(),
                CurrentParameterIndex = s.CurrentParameterIndex,
            }).ToArray();
        }

        void IDebuggeeListener.OnStopped(DebuggeeThread thread, ExecutionStopReason reason, Exception exception)
        {
            // The exception crosses as its type's full name and its message, both null when the
            // stop has no exception. The reason is sent as an int.
            session.OnStopped(ToSnapshot(thread), (int)reason, exception?.GetType().FullName, exception?.Message);
        }

        private FrameEvaluator CreateEvaluator(int threadId, int frameIndex, bool visualBasic, string notStoppedMessage)
        {
            // The context is built inside a factory, so the thread and frame are looked up when
            // the evaluator requests them, not when it is created.
            return new FrameEvaluator(() =>
            {
                ScriptDebuggeeFrame frame = null;
                // Threads are searched only while the controller has a stopped thread. Otherwise,
                // and for an unknown thread id or an index outside 0 to Length-1 (e.g. 3 with
                // three frames), the frame stays null and the context gets only notStoppedMessage
                // to work with.
                var thread = Controller.StoppedThread != null
                    ? ScriptDebuggee.GetThreads().FirstOrDefault(t => t.Id == threadId)
                    : null;
                if (thread != null)
                {
                    var frames = thread.GetFrames();
                    if (frameIndex >= 0 && frameIndex < frames.Length)
                        frame = frames[frameIndex];
                }
                return new EvaluationContext(frame, Controller.CurrentException, visualBasic, notStoppedMessage);
            });
        }

        private static ThreadSnapshot ToSnapshot(DebuggeeThread thread)
        {
            // Copies the thread's id, its name, and each frame's method, span and names into
            // snapshot objects.
            return new ThreadSnapshot
            {
                Id = thread.Id,
                Name = thread.Name,
                Frames = thread.GetFrames().Select(f => new FrameSnapshot
                {
                    MethodName = f.MethodName,
                    File = f.FilePath,
                    Line = f.Line,
                    Column = f.Column,
                    EndLine = f.EndLine,
                    EndColumn = f.EndColumn,
                    Names = f.Names.ToArray(),
                }).ToArray(),
            };
        }

        internal static EvaluationData ToData(EvaluationResult result)
        {
            var value = result as ValueEvaluationResult;
            var error = result as ErrorEvaluationResult;
            var group = result as GroupEvaluationResult;
            // Expression and Name are copied for every kind; the other fields depend on the kind.
            var data = new EvaluationData { Expression = result.Expression, Name = result.Name };
            if (value != null)
            {
                data.Kind = EvaluationData.ValueKind;
                data.Value = value.ValueString;
                data.TypeFullName = value.Metadata.TypeFullName;
                data.MemberKind = (int)value.Metadata.MemberKind;
                data.Visibility = (int)value.Metadata.Visibility;
                data.IsStatic = value.Metadata.IsStatic;
                data.HasChildren = value.HasChildren;
            }
            else if (group != null)
            {
                data.Kind = EvaluationData.GroupKind;
                data.Description = group.Description;
                data.Tag = group.Tag;
            }
            else
            {
                // Any result that is neither a value nor a group is sent as an error. Its message
                // is null unless the result is an ErrorEvaluationResult.
                data.Kind = EvaluationData.ErrorKind;
                data.ErrorMessage = error?.ErrorMessage;
            }
            return data;
        }
    }
}
