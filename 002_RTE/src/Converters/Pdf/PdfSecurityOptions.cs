/*
 * Holds the switches, passwords and key size (128-bit unless changed) used when encrypting output.
 */
namespace RTE.Converters.Pdf {
using System;

public class PdfSecurityOptions
{
	public bool CanPrint;
	public bool CanCopyContent;
	public bool CanEditContent;
	public bool CanFillFormFields;
	public bool CanEditAnnotations;
	public bool CanAssembleDocument;
	public string UserPassword;
	public string OwnerPassword;

	public EncryptionKeySize KeySize = EncryptionKeySize.EncryptKey128Bit;

	public PdfSecurityOptions()
	{
	}

	/// <summary>
	/// Folds the switches into flags starting from None: CanCopyContent adds both copy flags and
	/// CanPrint both print flags, while each other switch adds one.
	/// </summary>
	internal UserAccessPermission GetUserAccessPermission(){
		UserAccessPermission permission =  UserAccessPermission.None;
		if(CanCopyContent){
		 permission |= UserAccessPermission.CopyContent;	
		 permission |= UserAccessPermission.CopyContentForAccessiblility;	
		}
		if(CanPrint){
		 permission |= UserAccessPermission.Print;
		 permission |= UserAccessPermission.PrintFaithful;
		}
		
		if(CanEditContent){
		 permission |= UserAccessPermission.Modify;
		}
		
		if(CanFillFormFields){
		 permission |= UserAccessPermission.FillFormFields;
		}
		if(CanEditAnnotations){
		 permission |= UserAccessPermission.EditAnnotations;
		}
		if(CanAssembleDocument){
		 permission |= UserAccessPermission.Assemble;
		}		
		return permission;
	}
	
	internal bool NeedEncryption{
		get{
			// A password of only whitespace counts as absent, so "  " for both passwords gives
			// false.
			return ( (UserPassword != null && UserPassword.Trim()!="")
								|| (OwnerPassword != null && OwnerPassword.Trim()!="") );
		}
	}
}
}
