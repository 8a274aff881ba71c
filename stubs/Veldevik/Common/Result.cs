// Stand-in for Veldevik.Common.Result of the Veldevik library: the outcome of an operation that may
// fail with a message instead of an exception.
using System;

namespace Veldevik.Common
{
    [Serializable]
    public class Result
    {
        protected Result(bool isSuccess, string errorMessage, string message)
        {
            IsSuccess = isSuccess;
            ErrorMessage = errorMessage;
            Message = message;
        }

        public bool IsSuccess { get; private set; }

        public bool IsFailure => !IsSuccess;

        /// <summary>Why the operation failed; null on success.</summary>
        public string ErrorMessage { get; private set; }

        /// <summary>An optional note given with a success.</summary>
        public string Message { get; private set; }

        public static Result Ok(string message = null)
        {
            return new Result(true, null, message);
        }

        public static Result Fail(string errorMessage)
        {
            return new Result(false, errorMessage ?? string.Empty, null);
        }

        public override string ToString()
        {
            return IsSuccess ? "Ok" : "Fail: " + ErrorMessage;
        }
    }
}
