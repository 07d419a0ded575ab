using System;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Security.Cryptography;

/// <summary>
/// Helper class for generating and validating product license numbers, and activation codes.
/// 
/// NOTE: Serial number == License Number
/// </summary>
public class ActivationCodes
{
    /// <summary>
    /// Create a 16 digit license (or serial) number, formatted as:
    /// PPAABBBBBBBBBBBB, where 
    /// PP is product ID number ( 1 ~ 99), 
    /// AA is activation ID number (01 ~ 99), 
    /// B are random digits.
    /// </summary>
    /// <param name="productID">Predefined product id.</param>
    /// <param name="activationID">Customer activation ID (starts at 1).</param>
    public static string CreateSerialNumber(int productID, int activationID)
    {
        if (IDIsValid(productID) && IDIsValid(activationID))
        {
            StringBuilder number = new StringBuilder(16);
            number.Append(productID.ToString("00"));
            number.Append(activationID.ToString("00"));
            for (int ii = 0; ii < 12; ii++)
            {
                number.Append(ActivationCodes.GetRandomDigit());
            }
            return number.ToString();
        }

        return null;
    }

    public static string CreateLicenseNumber(int productID, int activationID)
    {
        return CreateSerialNumber(productID, activationID);
    }

    /// <summary>
    /// Create 16 digit activation code, formatted as: PPDDDDDDDDDDDDDD, where PP is product ID
    /// number (1 ~ 99, same as the serial number), D are digits of the unique hash (using SHA1).
    /// </summary>
    /// <param name="serialNumber"></param>
    /// <param name="licenseNumber"></param>
    public static string CreateActivationCode(string serialNumber, string licenseNumber)
    {
        return ActivationCodeCore(CodeDeformat(serialNumber), 
                                  CodeDeformat(licenseNumber), 
                                  false);
    }

    /// <summary>
    /// Create 16 digit deactivation code, formatted as: PPDDDDDDDDDDDDDD, where PP is product ID
    /// number (1 ~ 99, same as the serial number), D are digits of the unique hash (using SHA1).
    /// </summary>
    /// <param name="serialNumber"></param>
    /// <param name="licenseNumber"></param>
    public static string CreateDeactivationCode(string serialNumber, string licenseNumber)
    {
        return ActivationCodeCore(CodeDeformat(serialNumber),
                                  CodeDeformat(licenseNumber),
                                  true);
    }

    private static string ActivationCodeCore(string serialNumber, string licenseNumber, bool deactivation)
    {
        if ( CodeValidate(serialNumber) &&
             CodeValidate(licenseNumber, GetProductID(serialNumber) ) )
        {
            // Put the hash input data together, using ASCII digits
            byte[] media = new byte[64];
            byte[] serial = Encoding.ASCII.GetBytes(serialNumber);
            byte[] license = Encoding.ASCII.GetBytes(licenseNumber);

            if (deactivation)
            {
                Array.Copy(serial, 0, media, 0, 16);
                Array.Copy(license, 0, media, 16, 16);
                Array.Copy(serial, 0, media, 32, 16);
                Array.Copy(license, 0, media, 48, 16);
            }
            else
            {
                Array.Copy(serial, 0, media, 0, 16);
                Array.Copy(license, 0, media, 16, 16);
                Array.Copy(license, 0, media, 32, 16);
                Array.Copy(serial, 0, media, 48, 16);
            }

            // Compute SHA1 hash
            byte[] hash = SHA1.Create().ComputeHash(media);

            // Build the activation code
            StringBuilder codes = new StringBuilder(16);            
            codes.Append(serialNumber.Substring(0, 2));
            for (int ii = 0; ii < 14; ii++)
            {
                codes.Append(hash[ii] % 10);
            }

            return codes.ToString();
        }

        return null;
    }

    public static string CodeFormat(string code)
    {
        if (CodeValidate(code)) 
        {
            StringBuilder result = new StringBuilder(19);

            for (int ii = 0; ii < 4; ii++)
            {
                result.Append(code.Substring(ii * 4, 4));
                if ( ii < 3 )
                {
                    result.Append("  ");
                }
            }

            return result.ToString();
        }

        return null;
    }

    /// <summary>
    /// Separate out a 16 digit code.
    /// </summary>
    /// <param name="code"></param>
    public static string CodeDeformat(string code)
    {
        StringBuilder result = new StringBuilder(16);

        for (int ii = 0; ii < code.Length; ii++)
        {
            result.Append(GetDigitString(code.Substring(ii, 1)));
        }

        return result.ToString();
    }

    private static string GetDigitString(string digit)
    {
        try
        {
            int value = Convert.ToInt32(digit);
            return value.ToString();
        }
        catch
        {
            return null;
        }
    }

    public static bool CodeValidate(string code)
    {
        // Verify the "is number" pattern of 16 digits
        if (code.Length != 16)
        {
            return false;
        }

        if (Regex.IsMatch(code, "^[0-9]{16}$"))
        {
            return true;
        }

        return false;
    }

    public static bool CodeValidate(string code, int productID)
    {
        if (CodeValidate(code) && IDIsValid(productID) && GetProductID(code) == productID)
        {
            return true;
        }

        return false;
    }

    private static int GetProductID(string code)
    {
        return Convert.ToInt32(code.Substring(0, 2));
    }

    private static bool IDIsValid(int testValue)
    {
        if (testValue > 0 && testValue < 100)
        {
            return true;
        }

        return false;
    }

    internal static int GetRandomDigit()
    {
        RNGCryptoServiceProvider provider = new RNGCryptoServiceProvider();
        byte[] bytes = new byte[1];
        do
        {
            provider.GetBytes(bytes);
        } while (bytes[0] > 249);

        return bytes[0] % 10;
    }
}
