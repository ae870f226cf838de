/*
 * Checks a registration code through ZenvitorReg's server verification, passing the lowercased app
 * type; the email argument never affects the result.
 */
namespace RenraRix.Data.Interface
{
	using System;
	using XLicenseLib;
	using LorviVio;

	internal class XPhoneWXVerifySN : IXWServerValid {
		public XWLicense_RegisterState ServerValid(string bstrEmail, string bstrCode) {
			if (ZenvitorReg.VerifySNFromServer(bstrCode, Program.AppSettings.AppType.ToLower()))
				return XWLicense_RegisterState.REGSTATE_SUCCESS;

			return XWLicense_RegisterState.REGSTATE_FAILURE;
		}
	}
}
