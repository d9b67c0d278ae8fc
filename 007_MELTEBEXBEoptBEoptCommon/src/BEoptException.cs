/*
 * Defines exceptions that carry their own message and know how to log it. A caller that catches a
 * BEoptException calls Action with an NLog logger, and the subclass picks the level: Fatal for
 * FatalBEoptException and Error for NonFatalBEoptException.
 */
using System;
using global::NLog;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public abstract class BEoptException : ApplicationException
    {
        public abstract void Action(Logger logger, object parameters);

        public string ErrorMessage { get; set; }

        /// <summary>
        /// This constructor does not pass the message to ApplicationException, so Message keeps its
        /// default text and only ErrorMessage holds the given text.
        /// </summary>
        protected BEoptException(string errorMessage)
        {
            ErrorMessage = errorMessage;
        }

        protected BEoptException(string errorMessage, Exception innerException)
            : base(errorMessage, innerException)
        {
            ErrorMessage = errorMessage;
        }

        /// <summary>
        /// ErrorMessage stays null here, so Action would log a null message.
        /// </summary>
        protected BEoptException()
        {
        }
    }

    public class FatalBEoptException : BEoptException
    {
        public FatalBEoptException(string errorMessage) : base(errorMessage) { }
        public FatalBEoptException(string errorMessage, Exception innerException) : base(errorMessage, innerException) { }
        public FatalBEoptException() { }

        public override void Action(Logger logger, object parameters)
        {
            logger.Fatal(ErrorMessage);
        }
    }

    public class NonFatalBEoptException : BEoptException
    {
        public NonFatalBEoptException(string errorMessage) : base(errorMessage) { }
        public NonFatalBEoptException(string errorMessage, Exception innerException) : base(errorMessage, innerException) { }
        public NonFatalBEoptException() { }

        public override void Action(Logger logger, object parameters)
        {
            logger.Error(ErrorMessage);
        }
    }
}
