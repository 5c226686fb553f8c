/*
 * Keeps the licence in one XML file under the machine-wide application data folder. GetLicence
 * creates the folder if needed. When the file cannot be loaded, it writes the licence object's
 * current content to the file and loads it back.
 */
using System;
using System.IO;
using Prilelia.Excelerator.Sage200.Standard.My;
using Prilelia.Licence;
using com.softwarekey.Client.Licensing;

namespace Prilelia.Excelerator.Sage200.Standard
{
	public class StandardFileLicenceStore : ILicenceStore
	{
		public void GetLicence(WritableLicense licence)
		{
			if (!Directory.Exists(LicencePath))
			{
				MyProject.Computer.FileSystem.CreateDirectory(LicencePath);
			}
			if (!licence.LoadFile(FullPath()))
			{
				SaveLicence(licence);
				licence.LoadFile(FullPath());
			}
		}

		/// <summary>
		/// Ends with a separator so that FullPath can append the file name.
		/// </summary>
		protected string LicencePath => Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Prilelia\\Excelerator\\";

		protected string FullPath()
		{
			return LicencePath + "Sage200Licences.xml";
		}

		public StandardFileLicenceStore(string prodName)
		{
		}

		public StandardFileLicenceStore()
		{
		}

		public void SaveLicence(WritableLicense licence)
		{
			licence.WriteLicenseFile(FullPath());
		}

		public LicenceStoreType LicenceStoreType => LicenceStoreType.Standard;
	}
}
