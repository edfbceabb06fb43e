// Stand-in for the SignLib2003 library (Office 2003 document signing), which is not available.
// CKSService only declares a field of type SignDocument and uses none of its members.
namespace SignLib2003
{
    public class SignDocument
    {
    }
}
