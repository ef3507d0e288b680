namespace StringHelperTest
{
    public class StringHelper
    {


        // Comparison mode for replacing text.
        public enum CompareMethods
        {
            /// <summary>
            /// Text ignores letter case and Binary matches exactly.
            /// </summary>
            Text,
            Binary
        }


        // Returns a string in which a specified substring has been replaced with another substring.
        public static string ReplaceText(string Expression, string SearchText, string ReplaceText, CompareMethods Method)
        {
            string intermediateResult;
            if (Method == CompareMethods.Text)
            {
                // Perform a case-insensitive search.
                intermediateResult = "";

                // Uppercase string for a case-insensitive text compare.
                SearchText = SearchText.ToUpper();

                // Uppercase comparison used with search, but Expression fragments copied from the  
                // original string, retain their case.
                int locationOfText;
                string uppercaseOriginal = Expression.ToUpper();

                locationOfText = uppercaseOriginal.IndexOf(SearchText);
                // An empty search text matches at every position and consumes nothing, so it
                // replaces nothing and the text is returned as it is.
                while (locationOfText >= 0 && SearchText.Length > 0)
                {
                    intermediateResult = intermediateResult + Expression.Substring(0, locationOfText) + ReplaceText;
                    // Both strings are cut at the same offset so they stay aligned, and positions
                    // found in the uppercase copy keep pointing at the same text in Expression.
                    // For example, "aXbx" with "x" → "-" gives "a-" and "bx", then "a-b-".
                    Expression = Expression.Substring(locationOfText + SearchText.Length);
                    // The search resumes after the whole match, so matches never overlap: "aaa"
                    // with "aa" is replaced only once.
                    uppercaseOriginal = uppercaseOriginal.Substring(locationOfText + SearchText.Length);
                    locationOfText = uppercaseOriginal.IndexOf(SearchText);
                }
                // Whatever follows the last match, or the whole input if nothing matched, is
                // copied with its original casing.
                intermediateResult += Expression;
            }
            else
            {
                // Do a binary comparison
                intermediateResult = Expression.Replace(SearchText, ReplaceText);
            }

            return intermediateResult;
        }


        // Alternative implementation of ReplaceText.
        // Uses StringBuilder instead of string.
        public static string ReplaceTextB(string Expression, string SearchText, string ReplaceText, CompareMethods Method)
        {
            if (Method == CompareMethods.Text)
            {
                // Perform a case-insensitive search.
                System.Text.StringBuilder intermediateResult = new System.Text.StringBuilder();

                // Uppercase string for a case-insensitive text compare.
                SearchText = SearchText.ToUpper();

                // Uppercase comparison used with search, but Expression fragments copied from the  
                // original string, retain their case.
                int locationOfText;
                string uppercaseOriginal = Expression.ToUpper();

                locationOfText = uppercaseOriginal.IndexOf(SearchText);
                while (locationOfText >= 0 && SearchText.Length > 0)
                {
                    // This is the same lockstep slicing as in ReplaceText, but the pieces are
                    // appended to one builder instead of building a new string on every match.
                    intermediateResult.Append(Expression.Substring(0, locationOfText) + ReplaceText);
                    Expression = Expression.Substring(locationOfText + SearchText.Length);
                    uppercaseOriginal = uppercaseOriginal.Substring(locationOfText + SearchText.Length);
                    locationOfText = uppercaseOriginal.IndexOf(SearchText);
                }
                intermediateResult.Append(Expression);
                return intermediateResult.ToString();
            }
            else
            {
                // Do a binary comparison
                return Expression.Replace(SearchText, ReplaceText);
            }

        }

    }
}
