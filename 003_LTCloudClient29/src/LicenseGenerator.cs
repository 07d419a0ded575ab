/*
 * Generates random digit codes and scrambles them reversibly. SwizzleCode adds a fixed salt digit
 * by digit and swaps mirrored pairs. It then runs one round of in-place mirror addition plus a
 * right rotation per digit. UnswizzleCode undoes these steps in reverse order, so an even-length
 * code of up to 16 digits comes back unchanged. Every step works on decimal digit strings modulo
 * 10.
 */
using System;
using System.Text;

/// <summary>
/// Helper class C# code to generate licenses and activation codes.
/// </summary>
public class LicenseGenerator
{
    /// <summary>
    /// Per-position offsets for salting; its 16 digits cap the length of codes that SwizzleCode and
    /// UnswizzleCode accept.
    /// </summary>
    private static string mSalt = "1234567890123456";

    /// <summary>
    /// Each digit comes from ActivationCodes.GetRandomDigit, which rejects bytes above 249 so all
    /// ten digits are equally likely.
    /// </summary>
    public static string CreateRandomCode(int length)
    {
        StringBuilder code = new StringBuilder(length);
        for (int ii = 0; ii < length; ii++)
        {
            code.Append( ActivationCodes.GetRandomDigit() );
        }

        return code.ToString();
    }

    public static string SwizzleCode(string code)
    {
        int length = code.Length;
        string swizzled = SwapDigits(SaltKeyDigits(code));

        for (int ii = 0; ii < length; ii++)
        {
            swizzled = RotateDigitsForward(AddDigits(swizzled));
        }

        return swizzled;
    }

    public static string UnswizzleCode(string code)
    {
        string unswizzled = code;

        for (int length = code.Length, ii = 0; ii < length; ii++)
        {
            unswizzled = SubtractDigits(RotateDigitsBackward(unswizzled));
        }

        unswizzled = UnsaltKeyDigits(SwapDigits(unswizzled));
        return unswizzled;
    }

    /// <summary>
    /// Shifts right by one, moving the last digit to the front: 1234 becomes 4123.
    /// </summary>
    private static string RotateDigitsForward(string code)
    {
        StringBuilder rotated = new StringBuilder(code);
        int length = code.Length;
        char tmp = rotated[length - 1];

        for (int ii = length - 1; ii > 0; ii--)
        {
            rotated[ii] = rotated[ii - 1];
        }

        rotated[0] = tmp;

        return rotated.ToString();
    }

    private static string RotateDigitsBackward(string code)
    {
        StringBuilder rotated = new StringBuilder(code);
        int length = code.Length;
        char tmp = rotated[0];

        for (int ii = 0; ii < length - 1; ii++)
        {
            rotated[ii] = rotated[ii + 1];
        }

        rotated[length - 1] = tmp;

        return rotated.ToString();
    }

    /// <summary>
    /// Updates in place from left to right, so later steps read digits already changed: 1234
    /// becomes 5234, 5534, 5584, then 5589.
    /// </summary>
    private static string AddDigits(string code)
    {
        int x, y;
        int length = code.Length;
        StringBuilder result = new StringBuilder(code);

        for (int ii = 0; ii < length; ii++)
        {
            x = Convert.ToInt32(result[ii].ToString());
            y = Convert.ToInt32(result[(length - 1) - ii].ToString());
            x = (x + y) % 10;
            result[ii] = Convert.ToChar(x.ToString());
        }

        return result.ToString();
    }

    /// <summary>
    /// Runs right to left to undo AddDigits in reverse, borrowing 10 when a difference is negative:
    /// 5589 becomes 5584, 5534, 5234, then 1234.
    /// </summary>
    private static string SubtractDigits(string code)
    {
        int x, y;
        int length = code.Length;
        StringBuilder result = new StringBuilder(code);

        for (int ii = length - 1; ii >= 0; ii--)
        {
            x = Convert.ToInt32(result[ii].ToString());
            y = Convert.ToInt32(result[(length - 1) - ii].ToString());
            if ((x - y) < 0)
            {
                x = x + 10;
            }
            x = x - y;
            result[ii] = Convert.ToChar(x.ToString());
        }

        return result.ToString();
    }

    /// <summary>
    /// Adds the salt digit at the same position modulo 10; a code longer than the salt makes
    /// Substring throw.
    /// </summary>
    private static string SaltKeyDigits(string code)
    {
        int x, y;
        int length = code.Length;
        StringBuilder salted = new StringBuilder(length);

        for (int ii = 0; ii < length; ii++)
        {
            x = Convert.ToInt32(code.Substring(ii, 1));
            y = Convert.ToInt32(mSalt.Substring(ii, 1));
            x = (x + y) % 10;
            salted.Append(x);
        }

        return salted.ToString();
    }

    private static string UnsaltKeyDigits(string code)
    {
        int x, y;
        int length = code.Length;
        StringBuilder unsalted = new StringBuilder(length);

        for (int ii = 0; ii < length; ii++)
        {
            x = Convert.ToInt32(code.Substring(ii, 1));
            y = Convert.ToInt32(mSalt.Substring(ii, 1));
            // Borrows 10 when the difference is negative, so each digit returns to its value
            // before salting.
            if ((x - y) < 0)
            {
                x = x + 10;
            }
            x = x - y;
            unsalted.Append(x);
        }

        return unsalted.ToString();
    }

    /// <summary>
    /// Swaps positions i and length-1-i for even i below half the length; for 16 digits that swaps
    /// 0 with 15, 2 with 13, 4 with 11 and 6 with 9. Being its own inverse, it serves both
    /// directions.
    /// </summary>
    private static string SwapDigits(string code)
    {
        char index_0, index_n;
        int length = code.Length;
        StringBuilder result = new StringBuilder(code);

        int sl_by_2 = Math.Abs(length / 2);
        for (int ii = 0; ii < sl_by_2; ii += 2)
        {
            index_0 = result[ii];
            index_n = result[(length - 1) - ii];
            result[(length - 1) - ii] = index_0;
            result[ii] = index_n;
        }

        return result.ToString();
    }
}
