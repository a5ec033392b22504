/*
 * Response outcomes valued like HTTP status codes: 200, 400, 500 and 501.
 */
namespace Models
{
    public enum ResponseCode : int
    {
        OK = 200,
        Reject = 400,
        Error = 500,
        Unknown = 501
    }
}
