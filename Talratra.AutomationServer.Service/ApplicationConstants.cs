/*
 * Holds static values in one place: a 24-byte array field, a product code string and two
 * 32-character hexadecimal string constants.
 */
namespace Talratra.AutomationServer.Service
{
    public class ApplicationConstants
    {
        public static byte[] LICKEY = new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 };
        public const string PRODUCTCODE   = ("PRIROFEN2016");
        public const string LICLOCAL_MD5  = ("E0465A6E4160EC9267BD51C95524023C");
        public const string LICCOMMON_MD5 = ("AD5701FB37343D5B396F6AFF3E798883");
    }
}
