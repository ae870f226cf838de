/*
 * Checks a registration code locally through ZenvitorReg and maps the result to success or
 * failure; the email argument is ignored.
 */
namespace RenraRix.Data.Interface
{
	using XLicenseLib;
	using LorviVio;

	internal class XPhoneXWCompareSN : IXWCompare, License.ILicenseCompare {
		public XWLicense_RegisterState Compare(string bstrEmail, string bstrCode) {
			if (ZenvitorReg.VerifySNFromLocal(bstrCode))
				return XWLicense_RegisterState.REGSTATE_SUCCESS;
			else
				return XWLicense_RegisterState.REGSTATE_FAILURE;
		}
	}
}
