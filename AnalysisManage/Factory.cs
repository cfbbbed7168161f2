/*
 * Chooses and builds the field matcher for a text field. A requested mode of Nothing is first
 * inferred from the field's parameters and tags. The mode's name then selects a class in the
 * AnalysisManage.FieldMatch namespace, which is created by reflection.
 */
using System;
using System.Reflection;
using Entity.Config;

namespace AnalysisManage
{
    class Factory
    {
        public static FieldMatch.FieldMatch CreateFieldMatch(MatchModeOption MatchMode, TextFieldBase TextField)
        {
            // Only "Nothing" infers a mode. Parameters win first, so any field with parameters
            // becomes Regex. If no rule applies, the mode stays Nothing.
            if (MatchMode.ToString() == "Nothing")
            {
                if (!string.IsNullOrEmpty(TextField.Parameters))
                {
                    MatchMode = MatchModeOption.Regex;
                }
                else if (!string.IsNullOrEmpty(TextField.BeginTag) && !string.IsNullOrEmpty(TextField.EndTag))
                {
                    MatchMode = MatchModeOption.General;
                }
                else if ((!string.IsNullOrEmpty(TextField.BeginTag) && string.IsNullOrEmpty(TextField.EndTag) && !string.IsNullOrEmpty(TextField.Parameters))
                    || (!string.IsNullOrEmpty(TextField.BeginTag) && !string.IsNullOrEmpty(TextField.EndTag) && !string.IsNullOrEmpty(TextField.Parameters)))
                {
                    MatchMode = MatchModeOption.Regex;
                }
            }
            Object[] ConstructInfo = { TextField };
            // For mode General the type name is AnalysisManage.FieldMatch.GeneralMatch. It is
            // looked up ignoring case and built with the one-argument constructor. If no such type
            // exists, CreateInstance returns null, and so does this method.
            return (FieldMatch.FieldMatch)Assembly.Load("AnalysisManage").CreateInstance("AnalysisManage.FieldMatch." + MatchMode + "Match", true, BindingFlags.Default, null, ConstructInfo, null, null);
        }
    }
}
