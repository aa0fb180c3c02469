/*
 * A Variable holds a name, a default value, a setting type and a loosely typed value, and raises
 * PropertyChanged when Name, DefaultValue or VariableType is set. GetPlaceholdersWithValues reads
 * the value according to VariableType, casts it to the matching setting type, and collects
 * {Type:Name} placeholders from its text, search criteria, metadata fields or SQL query. Sorting
 * and equality look only at Name.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Telmevio.Configuration;
using System.Text.RegularExpressions;
using Telmevio.Configuration.SettingTypes;
using Telmevio.Docuware;

namespace Telmevio.DocuRouter.Common
{
    public class Variable : INotifyPropertyChanged, IComparable<Variable>, IEquatable<Variable>
    {
        public event PropertyChangedEventHandler PropertyChanged;

        private string _name;
        public string Name
        {
            get { return _name; }
            set
            {
                _name = value;
                OnPropertyChanged("Name");
            }
        }

        private string _defaultValue;
        public string DefaultValue
        {
            get { return _defaultValue; }
            set
            {
                _defaultValue = value;
                OnPropertyChanged("DefaultValue");
            }
        }

        private SettingsType _variableType;
        public SettingsType VariableType
        {
            get { return _variableType; }
            set
            {
                _variableType = value;
                OnPropertyChanged("VariableType");
            }
        }

        public bool IsMandatory { get; set; }

        public bool IsInternal { get; set; }

        public bool IsDeleted { get; set; }

        private object _value;
        /// <summary>
        /// Unlike Name, setting Value raises no change notification. Its runtime type must match
        /// VariableType, because GetPlaceholdersWithValues casts it on that basis.
        /// </summary>
        public object Value { get { return _value; } set { _value = value; } }

        /// <summary>
        /// Returns every distinct placeholder in the value, keyed "DW:Name", "DWA:Name" or Name, each
        /// mapped to null so it can be filled in later.
        /// </summary>
        public Dictionary<string, string> GetPlaceholdersWithValues()
        {
            // VarType greedily takes everything up to the last colon that is followed by a valid
            // name. For example, "{DW:Invoice_No}" gives VarType "DW" and VarName "Invoice_No",
            // while "{X:Y:Z}" gives VarType "X:Y" and VarName "Z".
            const string regex = @"\{(?<VarType>[^}]+)[\:]{1}(?<VarName>[A-Za-z0-9_\-]+)\}";
            
            var placeholders = new Dictionary<string, string>();

            switch (_variableType)
            {
                case SettingsType.Text:
                    // Convert.ToString turns a null value into an empty string, so a null Text
                    // value yields no placeholders.
                    foreach (Match match in Regex.Matches(Convert.ToString(_value), regex))
                    {
                        // Only the DW and DWA prefixes are kept in the key, so "{Env:Path}"
                        // becomes the key "Path". The ContainsKey check collapses repeated
                        // placeholders into one entry.
                        string typ = string.Empty;
                        if (match.Groups["VarType"].Value == "DW") typ = "DW:";
                        else if (match.Groups["VarType"].Value == "DWA") typ = "DWA:";
                        if (!placeholders.ContainsKey(typ+match.Groups["VarName"].Value))
                            placeholders.Add(typ + match.Groups["VarName"].Value, null);
                    }
                    break;
                case SettingsType.DocuwareSearch:
                    // A value of another type makes this cast throw InvalidCastException. A null
                    // value throws when SearchCriteria is read. A null FieldValue makes
                    // Regex.Matches throw ArgumentNullException.
                    foreach (Metadata metadata in ((DocuwareSearchType)_value).SearchCriteria)
                    {
                        foreach (Match match in Regex.Matches(metadata.FieldValue, regex))
                        {
                            string typ = string.Empty;
                            if (match.Groups["VarType"].Value == "DW") typ = "DW:";
                            else if (match.Groups["VarType"].Value == "DWA") typ = "DWA:";
                            if (!placeholders.ContainsKey(typ + match.Groups["VarName"].Value))
                                placeholders.Add(typ + match.Groups["VarName"].Value, null);
                        }
                    }
                    break;
                case SettingsType.DocuwareMetadataUpdate:
                    // Placeholders are gathered across every metadata field into one dictionary,
                    // so a name used in several fields appears only once.
                    foreach (Metadata metadata in ((DocuwareMetadataUpdateType)_value).MetadataCollection)
                    {
                        foreach (Match match in Regex.Matches(metadata.FieldValue, regex))
                        {
                            string typ = string.Empty;
                            if (match.Groups["VarType"].Value == "DW") typ = "DW:";
                            else if (match.Groups["VarType"].Value == "DWA") typ = "DWA:";
                            if (!placeholders.ContainsKey(typ + match.Groups["VarName"].Value))
                                placeholders.Add(typ + match.Groups["VarName"].Value, null);
                        }
                    }
                    break;
                // Udf values carry no placeholders here, so an empty dictionary is returned.
                case SettingsType.Udf:
                    break;
                case SettingsType.Sql:
                    foreach (Match match in Regex.Matches(((SqlType)_value).Query, regex))
                    {
                        string typ = string.Empty;
                        if (match.Groups["VarType"].Value == "DW") typ = "DW:";
                        else if (match.Groups["VarType"].Value == "DWA") typ = "DWA:";
                        if (!placeholders.ContainsKey(typ + match.Groups["VarName"].Value))
                            placeholders.Add(typ + match.Groups["VarName"].Value, null);
                    }
                    break;
                // Any VariableType not listed above is rejected instead of returning an empty
                // result.
                default:
                    throw new ArgumentOutOfRangeException();
            }

            return placeholders;
        }

        protected void OnPropertyChanged(string name)
        {
            // Copying the delegate to a local means a subscriber that unsubscribes between the
            // null check and the call cannot cause a null invocation.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        public int CompareTo(Variable other)
        {
            // This is a culture-sensitive comparison of Name. It throws if other or this Name is
            // null.
            return Name.CompareTo(other.Name);
        }

        public bool Equals(Variable other)
        {
            // Equality is an ordinal, case-sensitive match on Name alone, so two variables with
            // different types or values still count as equal.
            return Name.Equals(other.Name);
        }

        public override string ToString()
        {
            // A null Value is concatenated as empty, giving for example "Name: ".
            return Name + ": " + Value;
        }
    }
}
