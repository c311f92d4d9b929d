/// <summary>The stack trace of the site's last unhandled error, kept by Global's Application_Error.</summary>
public class ErrorMessage
{
    public static string CustomError = "";
}
