/*
 * Describes the configuration of a transfer and the data types it works with. The interface holds
 * the fields read for each element and for each BOM structure line, and whether outdated revisions
 * may appear. InitLists receives the permitted node elements, BOM elements and source types and
 * returns a string. SourceField says where a value comes from and splits a parenthesised default
 * off its SourceName. TransferField adds an ID, a title, a description, an output format and a
 * string-to-string Translator, TransferElement identifies a node by key, ID and revision, and
 * TransferFieldData holds one read value and its output form tagged with a field ID.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Microsoft.VisualBasic.CompilerServices;

namespace VALRETIA.Framework.Interfaces
{
    /// <summary>
    /// this interface defines a basic Transfer
    /// </summary>
    public interface ITransferOptions
    {
        /// <summary>
        /// a list of fields that are part of an element
        /// </summary>
        List<TransferField> ElementFields { get; set; }

        /// <summary>
        /// a list of fields that are part of a BOM structure
        /// </summary>
        List<TransferField> StructureFields { get; set; }

        /// <summary>
        /// defines if revision outdated entries are allowed for multiple revisions in structure
        /// </summary>
        bool AllowMultipleRevisions { get; set; }

        string InitLists(List<string> ValidNodeElements, List<string> ValidBOMElements, List<string> ValidSourceTypes);


        #region Definition of elements to transfer with minimum parameters

        /// <summary>
        /// a basic transfer element, which must provide at least a key to be able to to anything sensible
        /// </summary>
        public class TransferElement
        {
            /// <summary>
            /// Backing fields for the four properties; the constructor starts the three strings
            /// empty and HasBom false, so a new element returns no null until a caller assigns one.
            /// </summary>
            private string _Key;
            private string _ID;
            private string _Rev;
            private bool _HasBom;

            public TransferElement() : base()
            {
                Key = "";
                ID = "";
                Rev = "";
                HasBom = false;
            }

            public string Key
            {
                get
                {
                    return _Key;
                }

                set
                {
                    _Key = value;
                }
            }

            public string ID
            {
                get
                {
                    return _ID;
                }

                set
                {
                    _ID = value;
                }
            }

            public string Rev
            {
                get
                {
                    return _Rev;
                }

                set
                {
                    _Rev = value;
                }
            }

            public bool HasBom
            {
                get
                {
                    return _HasBom;
                }

                set
                {
                    _HasBom = value;
                }
            }
        }
        #endregion


        #region Definition of source struct to read from TC with minimum parameters

        /// <summary>
        /// Names one value to read: SourceElement and SourceName locate it, SourceType gives its
        /// data type, and SourceName may carry a parenthesised default such as "Weight(0.5)", which
        /// the calculated properties below split apart.
        /// </summary>
        public class SourceField
        {
            #region TransferItem fields
            private string _SourceElement;
            private string _SourceName;
            private string _SourceType;
            #endregion

            /// <summary>
            /// Empty strings rather than null matter here, because the calculated properties call
            /// Contains on SourceName and ToUpper on SourceType, which throw on null.
            /// </summary>
            public SourceField() : base()
            {
                SourceElement = "";
                SourceName = "";
                SourceType = "";
            }

            #region TransferItem properties
            /// <summary>
            /// Category and Description group and label the property in a property grid, while the
            /// calculated properties are marked Browsable(false) and stay hidden there.
            /// </summary>
            [Category("Source"), Description("Element in source (valid values depend on source)")]
            public string SourceElement
            {
                get
                {
                    return _SourceElement;
                }

                set
                {
                    _SourceElement = value;
                }
            }

            [Category("Source"), Description("Field name in Element (valid values depend on source)")]
            public string SourceName
            {
                get
                {
                    return _SourceName;
                }

                set
                {
                    _SourceName = value;
                }
            }

            [Category("Source"), Description("Type of source data (String, Boolean, Date, Double, ...)")]
            public string SourceType
            {
                get
                {
                    return _SourceType;
                }

                set
                {
                    _SourceType = value;
                }
            }
            #endregion

            #region Calculated properties
            /// <summary>
            /// Returns the part of SourceName before its first '(', or the whole name when there is
            /// none: "Weight(0.5)" gives "Weight", "Weight" stays "Weight", and "(5)" gives an
            /// empty string.
            /// </summary>
            [Browsable(false)]
            public string SourceNameString
            {
                get
                {
                    string str;
                    

                    if(SourceName.Contains("("))
                    {
                        int I;
                        string Helper;
                        
                        Helper = SourceName;
                        I = Helper.IndexOf('(');
                        str = Helper.Substring(0, I);
                        
                    }
                    else
                    {
                        str = SourceName;
                        
                    }

                    return str;
                }
            }

            /// <summary>
            /// Returns the text between the first '(' and the first ')' of SourceName, or a default
            /// chosen by SourceType when there is no '('.
            /// </summary>
            [Browsable(false)]
            public string SourceDefault
            {
                get
                {
                    string str;
                    

                    if(SourceName.Contains("("))
                    {
                        int I, J;
                        string Helper;
                        
                        Helper = SourceName;
                        I = Helper.IndexOf('(');
                        J = Helper.IndexOf(')');
                        
                        if(J< 0)
                        {
                            J = Helper.Length;
                        }
                        
                        if(I < 0)
                        {
                            I = J;
                        }
                        
                        str = Helper.Substring(checked(I + 1), checked(J - I - 1));
                    }
                    else
                    {
                        // without a parenthesised default, the default depends on the type,
                        // compared case-insensitively after ToUpper: DOUBLE gives "0", BOOL or
                        // BOOLEAN gives "False", and every other type, including an empty one, gives an empty
                        // string
                        string TypeName = SourceType.ToUpper();
                        // CompareString with a false third argument compares binary, so a type
                        // written "Double" matches only because of the ToUpper above.
                        if(Operators.CompareString(TypeName, "DOUBLE", false) == 0)
                        {
                            str = "0";
                        }
                        else if(Operators.CompareString(TypeName, "BOOL", false) == 0 || Operators.CompareString(TypeName, "BOOLEAN", false) == 0)
                        {
                            str = "False";
                        }
                        else
                        {
                            str = "";
                        }
                    }
                    return str;
                }
            }
            #endregion


        }

        /// <summary>
        /// A SourceField extended with what the output needs: an ID, a display name, a description,
        /// a format string and a Translator dictionary.
        /// </summary>
        public class TransferField : SourceField
        {
            #region TransferItem fields
            private int _FieldID;
            private string _Name;
            private string _Description;
            private string _TargetFormat;
            private Dictionary<string, string> _Translator;
            #endregion

            /// <summary>
            /// The base constructor has already emptied the three source strings; FieldID stays 0
            /// and Translator stays null until assigned.
            /// </summary>
            public TransferField() : base()
            {
                Name = "";
                Description = "";
                TargetFormat = "";
            }
            /// <summary>
            /// Copies the three source properties of an existing SourceField; the other properties
            /// keep the defaults set through this(), and a null SrcField throws on the first
            /// property access.
            /// </summary>
            public TransferField(SourceField SrcField) : this()
            {
                SourceElement = SrcField.SourceElement;
                SourceName = SrcField.SourceName;
                SourceType = SrcField.SourceType;
            }

            #region TransferItem properties
            [Browsable(false)]
            public int FieldID
            {
                get
                {
                    return _FieldID;
                }

                set
                {
                    _FieldID = value;
                }
            }

            [Category("Field"), Description("Name (used as title in output if 'EnableFieldTitles' is True")]
            public string Name
            {
                get
                {
                    return _Name;
                }

                set
                {
                    _Name = value;
                }
            }

            [Category("Field"), Description("Description for usage")]
            public string Description
            {
                get
                {
                    return _Description;
                }

                set
                {
                    _Description = value;
                }
            }

            [Category("Target"), Description("Format string for output in files")]
            public string TargetFormat
            {
                get
                {
                    return _TargetFormat;
                }

                set
                {
                    _TargetFormat = value;
                }
            }

            /// <summary>
            /// XmlIgnore keeps XmlSerializer from writing or reading it, so a deserialized
            /// TransferField comes back with a null Translator.
            /// </summary>
            [Browsable(false), System.Xml.Serialization.XmlIgnore]
            public Dictionary<string, string> Translator
            {
                get
                {
                    return _Translator;
                }

                set
                {
                    _Translator = value;
                }
            }
            #endregion

            #region ToString()
            /// <summary>
            /// Builds a one-line summary with FieldID padded to two digits: FieldID 3, Name
            /// "Weight", SourceElement "Item", SourceName "mass(0)", SourceType "Double" and
            /// TargetFormat "F2" give "(03)'Weight' from Item.mass(0), type=Double [F2]".
            /// </summary>
            public override string ToString()
            {
                string Result;

                Result = string.Format("({0:00})'{1}' from {2}.{3}, type={4}", FieldID, Name, SourceElement, SourceName, SourceType);
                // CompareString treats null as an empty string, so a null TargetFormat also leaves
                // the bracketed suffix off.
                if(Operators.CompareString(TargetFormat, "", false) != 0)
                {
                    Result = Result + string.Format(" [{0}]", TargetFormat);
                }
                return Result;
            }
            #endregion
        }

        public class TransferFieldData
        {
            #region Elements
            private int _FieldID;
            private string _InValue;
            private string _OutValue;
            #endregion

            public TransferFieldData()
            {
                InValue = "";
                OutValue = "";
            }
            #region Properties
            public int FieldID
            {
                get
                {
                    return _FieldID;
                }

                set
                {
                    _FieldID = value;
                }
            }
            public string InValue
            {
                get
                {
                    return _InValue;
                }

                set
                {
                    _InValue = value;
                }
            }

            public string OutValue
            {
                get
                {
                    return _OutValue;
                }

                set
                {
                    _OutValue = value;
                }
            }
            #endregion

            /// <summary>
            /// Shows the ID without padding, unlike TransferField.ToString: FieldID 7 with OutValue
            /// "12.5" gives "(7) 12.5", and InValue is not shown.
            /// </summary>
            public override string ToString()
            {
                return '(' + Conversions.ToString(FieldID) + ") " + OutValue;
            }
        }
        #endregion


    }
}
