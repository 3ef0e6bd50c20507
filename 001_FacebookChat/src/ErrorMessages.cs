/*
 * A plain pair of error texts, one short and one extended.
 */
namespace FacebookChat
{
    public class ErrorMessages
    {
        public string ErrorMessage;
        public string ErrorMessageExtended;
    }
}
