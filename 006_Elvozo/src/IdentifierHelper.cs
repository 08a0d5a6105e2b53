/*
 * Turns a name into an identifier made of letters, digits and underscores that does not start with
 * a digit or symbol. TryMakeIdentifier returns true and a null identifier when the name can be
 * used as is, including null or empty. Otherwise it returns false with a repaired copy.
 * EnsureIdentifier returns whichever string applies. The ref name is never modified.
 */
using System.Text;

internal class IdentifierHelper
{
    internal static string EnsureIdentifier(ref string name)
    {
        if (TryMakeIdentifier(ref name, out string identifier))
        {
            return name;
        }

        return identifier;
    }

    internal static bool TryMakeIdentifier(ref string name, out string identifier)
    {
        if (string.IsNullOrEmpty(name))
        {
            identifier = null;
            return true;
        }

        bool isValid = true;
        for (int i = 0; i < name.Length; i++)
        {
            char c = name[i];
            // char.IsLetterOrDigit accepts Unicode letters and digits, not only ASCII ones.
            if (!char.IsLetterOrDigit(c) && c != '_')
            {
                isValid = false;
                break;
            }
        }

        if (!isValid)
        {
            StringBuilder stringBuilder = new StringBuilder(name.Length);
            // An underscore prefix keeps a leading digit or symbol from starting the result.
            // Example: "3d-model" becomes "_3d_model".
            if (!char.IsLetter(name[0]) && name[0] != '_')
            {
                stringBuilder.Append('_');
            }

            for (int j = 0; j < name.Length; j++)
            {
                char c = name[j];
                if (char.IsLetterOrDigit(c) || c == '_')
                {
                    stringBuilder.Append(c);
                }
                else
                {
                    stringBuilder.Append('_');
                }
            }

            identifier = stringBuilder.ToString();
        }
        else if (!char.IsLetter(name[0]) && name[0] != '_')
        {
            // The name has only valid characters but starts with a digit, e.g. "3ds", which
            // becomes "_3ds" and counts as invalid.
            identifier = "_" + name;
            isValid = false;
        }
        else
        {
            identifier = null;
        }

        return isValid;
    }
}
