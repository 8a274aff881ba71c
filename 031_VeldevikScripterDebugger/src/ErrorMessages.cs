/*
 * Holds fixed error texts returned when an expression cannot be evaluated in the current debugger
 * state.
 */
namespace Veldevik.Scripter.Debugger;

public class ErrorMessages
{
    public const string UnableToEvaluteExpressionWhileRunning = "Unable to evaluate expression while running.";
    public const string UnableToEvaluteExpressionWhenNotStarted = "Unable to evaluate expression: debugging not started.";
}
