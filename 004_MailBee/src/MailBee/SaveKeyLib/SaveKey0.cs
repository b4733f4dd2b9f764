#region Using directives
using System;
using System.IO;
using System.Collections;
using System.Security;
using System.Runtime.InteropServices;
using System.Xml;
using System.Text.RegularExpressions;
using Microsoft.Win32;
#endregion

namespace MailBee.SaveKeyLib
{
	/// <summary>
	/// Abstract class to be a base type for various license save commands. Supports
	/// Command design pattern.
	/// </summary>
	public abstract class SaveLicenseKeyCommand
	{
		protected string _licenseKey = string.Empty;
		protected string _productName = string.Empty;

		public SaveLicenseKeyCommand(string licenseKey, string productName)
		{
			_licenseKey = licenseKey;
			_productName = productName;
		}
		public static ArrayList GetErrorDesc(Exception ex)
		{
			ArrayList ar = new ArrayList();
			ar.Add(ex.Message);

			// Only the wrapped exceptions thrown by Execute carry a second, inner message. Any
			// other exception gives a single entry.
			if (ex is ApplicationException &&
				ex.InnerException != null &&
				ex.InnerException.Message != null)
			{
				ar.Add(ex.InnerException.Message);
			}
			return ar;
		}
		public abstract void Execute();
		public abstract void UnExecute();
	}

	/// <summary>
	/// Concreate command to save the license key to machine.config file.
	/// </summary>
	public class SaveLicenseKeyToMachineConfigCommand : SaveLicenseKeyCommand
	{
		private const string WRONG_PERM = "Insufficient permissions to change machine.config file";
		private const string FILE_NOT_FOUND = "Machine.config file is not found in: '{0}'";
		private const string IO_ERROR = "Disk read/write failure";

		public SaveLicenseKeyToMachineConfigCommand(string licenseKey,string productName) : base(licenseKey, productName)
		{
		}

		public override void Execute()
		{
			// Builds the path <runtime dir>\config\machine.config for the runtime that is
			// currently loaded.
			string configDir = RuntimeEnvironment.GetRuntimeDirectory();
			configDir = Path.Combine(configDir, "config");

			string configFile = Path.Combine(configDir, "machine.config");

			if(File.Exists(configFile))
			{
				string cFileBakup  = Path.Combine(configDir, "machine.config.bak");

				try
				{
					// A backup is taken before changing the file. The finally block always deletes
					// it, on success as well as on failure, so it never outlasts the call.
					File.Copy(configFile,cFileBakup,true);

					// Load the machine.config
					XmlDocument doc = new XmlDocument();
					doc.Load(configFile);

					// Read the appSettings section of the machine.config file.
					XmlNodeList nl = doc.GetElementsByTagName("appSettings");
					if (nl.Count == 0)
					{
						XmlElement appSetEle = doc.CreateElement("appSettings");
						XmlNodeList nl1 = doc.GetElementsByTagName("configuration");
						// Assumes the document has a "configuration" element. If it doesn't,
						// indexing the empty list throws.
						nl1[0].AppendChild(appSetEle);
						// Now the document has appSettings element.
						nl = doc.GetElementsByTagName("appSettings");
					}

					XmlElement newElem = doc.CreateElement("add");
					XmlAttribute newAttrb = doc.CreateAttribute("key");
					newAttrb.Value = String.Format("{0}.LicenseKey", _productName) ;
					newElem.Attributes.Append(newAttrb);
					newAttrb = doc.CreateAttribute("value");
					newAttrb.Value = _licenseKey;
					newElem.Attributes.Append(newAttrb);

					// Remove the duplicate key, if it exists. Do the removal before inserting further as we don't
					// want to lose the inserted elements.

					for(int nCnt = nl[0].ChildNodes.Count - 1 ; nCnt >= 0  ; nCnt --) 
					{
						XmlNode node = nl[0].ChildNodes[nCnt];
						// An "add" element without a "key" attribute makes GetNamedItem return
						// null. That throws here, and the outer catch rethrows it.
						if (node.Name == "add" &&
							node.Attributes.GetNamedItem("key").Value.ToLower() 
							== String.Format("{0}.LicenseKey", _productName).ToLower())
						{
							nl[0].RemoveChild(node);
						}
					}

					// Now Insert the new element in the list.
					nl[0].AppendChild(newElem);
					// Save the document to a file. 
					doc.Save(configFile);
				}

				catch(UnauthorizedAccessException eWrong)
				{
					throw new ApplicationException(WRONG_PERM, eWrong);
				}
				catch(IOException eIO)
				{
					throw new ApplicationException(IO_ERROR, eIO);
				}
				catch(Exception)
				{
					// Other exceptions go out unwrapped, so callers see their own type and
					// message.
					throw;

				}
				finally
				{
					File.Delete(cFileBakup);
				}
                
			}
			else
			{
				// The message shows the config directory, not the full file path.
				throw new FileNotFoundException(string.Format(FILE_NOT_FOUND, configDir));
			}

		}

		public override void UnExecute()
		{
		}
	}

	/// <summary>
	/// Concrete command to save license key to registry. Saves the key to "SOFTWARE/AllaVo/MailBee.NET Objects".
	/// </summary>
	public class SaveLicenseKeyToRegistryCommand : SaveLicenseKeyCommand
	{
		private const string IO_ERROR = "Disk read/write failure";
		private const string WRONG_PERM = "Insufficient permissions to access the registry key.";
		private const string BRANCH_OPEN_FAILED = "HKLM/Software does not exist in the registry.";
		
		public SaveLicenseKeyToRegistryCommand(string licenseKey, string productName) : base(licenseKey, productName)
		{
		}

		public override void Execute()
		{
            RegistryKey regKey = null;

			try
			{
				// Returns null if HKLM\Software can't be opened. The helper calls below pass the
				// null along, which ends in the BRANCH_OPEN_FAILED branch.
				regKey = Registry.LocalMachine.OpenSubKey("Software", true);

				// Each step replaces regKey, so the finally block closes only the last key. The
				// parent handles opened along the way are not closed there.
				regKey = OpenOrCreateRegistrySubKey(regKey,
					"AllaVo",
					true);
          
				regKey = OpenOrCreateRegistrySubKey(regKey,
					"MailBee.NET Objects",
					true);

				if (regKey!=null)
				{
					// A null or empty key removes the stored value instead of writing one. If
					// there is no value, nothing is thrown.
					if (_licenseKey != null && _licenseKey.Length > 0)
                    {
                        // Secure the key by replacing bytes in last two fragments with ones from the master key
						regKey.SetValue(String.Format("{0}.LicenseKey", _productName), SecureLicenseKey(_licenseKey));
                    }
                    else
                    {
						// false means an absent value doesn't throw.
						regKey.DeleteValue(String.Format("{0}.LicenseKey", _productName), false);
                    }
			}
			else
			{
				throw new ApplicationException(BRANCH_OPEN_FAILED);
			}
		}
			catch(SecurityException seEx)
			{
				throw new ApplicationException(WRONG_PERM, seEx);
			}
			catch(IOException e)
			{
				throw new ApplicationException(IO_ERROR, e);
			}
			catch(Exception)
			{
				throw;
			}
			finally
			{
				if (regKey != null)
				{
					regKey.Close();
				}
        }
		}

		public override void UnExecute()
		{
		}

		private static RegistryKey OpenOrCreateRegistrySubKey(RegistryKey key, string subKeyName, bool writable)
		{
			// A null parent is passed straight through, so a chain of calls stops at the first
			// failure.
			if (key == null)
				return key;
			
			RegistryKey sKey = null;

			sKey = key.OpenSubKey(subKeyName, writable);
		
			if (sKey == null)
			{
				// Returns the new key open for writing, whatever value writable has.
				sKey = key.CreateSubKey(subKeyName);
			}
			
			return sKey;
    }
    
        /// <summary>
        /// Secures the key by replacing bytes representing second and third parts of the key
        /// with ones retrieved using "master" key, thus user would not be able to modify key string
        /// and still have that license key valid without original key generator
        /// </summary>
        /// <param name="key">Key string</param>
        /// <returns>Modified key string</returns>
		private static string SecureLicenseKey(string key)
        {
			string retVal = key;
			// Matches anywhere in the key: any 5 word characters, a dash, 28, a dash, 4. Extra
			// text around the match is dropped from the stored value. A key that doesn't match is
			// stored unchanged.
			string pattern = @"(?<firstPart>\w{5})-(?<secondPart>\w{28})-(?<thirdPart>\w{4})";

			Regex r = new Regex(pattern, RegexOptions.IgnoreCase);
			Match m = r.Match(key);

			if (m.Success)
            {
				string firstPart = m.Groups["firstPart"].Value;
				string secondPart = m.Groups["secondPart"].Value;
				string thirdPart = m.Groups["thirdPart"].Value;

                // Modify key parts with the "master" key data
				byte[] secondPartBytes = HexStringToBytes(secondPart);
				byte[] thirdPartBytes = HexStringToBytes(thirdPart);

				secondPart = GetXoredStringFromBytes(secondPartBytes);
				thirdPart = GetXoredStringFromBytes(thirdPartBytes);

                // Join the parts back together and return the secured key
				return String.Format("{0}-{1}-{2}", firstPart, secondPart, thirdPart);
            }
            else
            {
                // In case input string has incorrect format, return the original string
                return retVal;
            }
        }

        /// <summary>
        /// Converts array of hex string pairs to array of bytes
        /// </summary>
        /// <param name="hexString"></param>
        /// <returns></returns>
		private static byte[] HexStringToBytes(string hexString)
        {
			byte[] retVal = new byte[0];

			// An odd-length string gives an empty array, so the part comes back as an empty
			// string. A 28-character part gives 14 bytes.
			if (hexString.Length % 2 == 0)
            {
				retVal = new byte[hexString.Length / 2];
				int index = 0;

				for (int i = 0; i < hexString.Length; i += 2)
                {
					try
					{
						string characterString = hexString.Substring(i, 2);
						byte characterByte = byte.Parse(characterString, System.Globalization.NumberStyles.HexNumber);
						retVal[index] = characterByte;
						index++;
					}
					catch (FormatException)
                    {
						// On a non-hex pair the array keeps its full length. Pairs already read
						// stay, and the unread tail stays zero, so those bytes still go through
						// the XOR.
						return retVal;
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Converts bytes array to array of hex string pairs
        /// </summary>
        /// <param name="bytes">Bytes to convert</param>
        /// <returns>Converted string</returns>
		private static string BytesToHexString(byte[] bytes)
		{
			System.Text.StringBuilder s = new System.Text.StringBuilder();

			foreach (byte b in bytes)
			{
				// "X" gives uppercase hex with no padding. The next line pads it to two digits, so
				// each byte always becomes exactly two characters.
				var hexValue = b.ToString("X");
                s.Append(hexValue.Length > 1? hexValue : "0" + hexValue);
			}

			return s.ToString();
        }

        /// <summary>
        /// Converts bytes to array of XORed hex string pairs
        /// </summary>
        /// <param name="bytes">Bytes to process</param>
        /// <returns>XOR-ed string</returns>
        private static string GetXoredStringFromBytes(byte[] bytes)
        {
			for (int i = 0; i < bytes.Length; i++)
            {
				// Changes the caller's array in place. Each byte is XORed with 0x40, for example
				// 0x1F becomes 0x5F. The same XOR applied again restores the original byte.
				bytes[i] ^= Convert.ToByte('@');
            }
            
			return BytesToHexString(bytes);
		}
    }
}
