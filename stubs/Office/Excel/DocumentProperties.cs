// Stand-in for the custom document properties of an Excel workbook (Microsoft.Office.Core
// DocumentProperties of the host program, which is not here): kept in the workbook file by NPOI
// (the custom properties part of an xlsx, the document summary of an xls).
using System;
using System.Collections;
using System.Collections.Generic;
using NPOI.HPSF;
using NPOI.HSSF.UserModel;
using NPOI.XSSF.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    public partial class Workbook
    {
        /// <summary>The custom properties of the workbook (Add, enumeration, Item by name).</summary>
        public dynamic CustomDocumentProperties => new Microsoft.Office.Core.DocumentProperties(this);
    }
}

namespace Microsoft.Office.Core
{
    public enum MsoDocProperties { msoPropertyTypeNumber = 1, msoPropertyTypeBoolean = 2, msoPropertyTypeDate = 3, msoPropertyTypeString = 4, msoPropertyTypeFloat = 5 }

    /// <summary>One custom property of a workbook.</summary>
    public class DocumentProperty
    {
        private readonly DocumentProperties _owner;
        internal DocumentProperty(DocumentProperties owner, string name, object value) { _owner = owner; Name = name; Value = value; }
        public string Name { get; }
        /// <summary>
        /// Value has no setter in this stub, unlike Office, where a DocumentProperty's Value can be
        /// assigned. Here a value is changed by deleting the property and adding it again.
        /// </summary>
        public object Value { get; }
        public MsoDocProperties Type =>
            Value is bool ? MsoDocProperties.msoPropertyTypeBoolean :
            Value is DateTime ? MsoDocProperties.msoPropertyTypeDate :
            Value is int || Value is long ? MsoDocProperties.msoPropertyTypeNumber :
            Value is double ? MsoDocProperties.msoPropertyTypeFloat : MsoDocProperties.msoPropertyTypeString;
        public void Delete() => _owner.Remove(Name);
    }

    /// <summary>The custom properties of a workbook.</summary>
    public class DocumentProperties : IEnumerable
    {
        private readonly Microsoft.Office.Interop.Excel.Workbook _wb;
        internal DocumentProperties(Microsoft.Office.Interop.Excel.Workbook wb) { _wb = wb; }

        private List<DocumentProperty> All()
        {
            var list = new List<DocumentProperty>();
            if (_wb.Book is XSSFWorkbook x)
            {
                foreach (var p in x.GetProperties().CustomProperties.GetUnderlyingProperties().GetPropertyList())
                    list.Add(new DocumentProperty(this, p.name, p.Item));
            }
            else if (_wb.Book is HSSFWorkbook h && h.DocumentSummaryInformation?.CustomProperties != null)
            {
                var custom = h.DocumentSummaryInformation.CustomProperties;
                foreach (var name in custom.NameSet())
                    list.Add(new DocumentProperty(this, name.ToString(), custom[name.ToString()]));
            }
            return list;
        }

        public int Count => All().Count;

        /// <summary>A property by name or by 1-based position.</summary>
        public DocumentProperty this[object index]
        {
            get
            {
                var all = All();
                if (index is string name)
                    return all.Find(p => p.Name == name) ?? throw new ArgumentException("Invalid procedure call or argument: no property " + name);
                return all[Convert.ToInt32(index) - 1];
            }
        }

        /// <summary>Adds a property; the workbook keeps it when it is saved.</summary>
        public DocumentProperty Add(string Name, bool LinkToContent, object Type = null, object Value = null, object LinkSource = null)
        {
            if (All().Exists(p => p.Name == Name)) throw new ArgumentException("A property named " + Name + " already exists.");
            // This stub ignores the Type and LinkToContent arguments, unlike Office, which stores
            // the property with the type passed. Here the kind follows Value's runtime type, and
            // an xlsx keeps a DateTime as a string, so it reads back as msoPropertyTypeString.
            if (_wb.Book is XSSFWorkbook x)
            {
                var custom = x.GetProperties().CustomProperties;
                if (Value is bool b) custom.AddProperty(Name, b);
                else if (Value is int i) custom.AddProperty(Name, i);
                else if (Value is double d) custom.AddProperty(Name, d);
                else custom.AddProperty(Name, Convert.ToString(Value));
            }
            else if (_wb.Book is HSSFWorkbook h)
            {
                if (h.DocumentSummaryInformation == null) h.CreateInformationProperties();
                var custom = h.DocumentSummaryInformation.CustomProperties ?? new CustomProperties();
                if (Value is bool b) custom.Put(Name, b);
                else if (Value is int i) custom.Put(Name, i);
                else if (Value is double d) custom.Put(Name, d);
                else if (Value is DateTime t) custom.Put(Name, t);
                else custom.Put(Name, Convert.ToString(Value));
                h.DocumentSummaryInformation.CustomProperties = custom;
            }
            _wb.Saved = false;
            return this[Name];
        }

        internal void Remove(string name)
        {
            if (_wb.Book is XSSFWorkbook x)
                x.GetProperties().CustomProperties.GetUnderlyingProperties().GetPropertyList().RemoveAll(p => p.name == name);
            else if (_wb.Book is HSSFWorkbook h && h.DocumentSummaryInformation?.CustomProperties != null)
                h.DocumentSummaryInformation.CustomProperties.Remove(name);
            _wb.Saved = false;
        }

        public IEnumerator GetEnumerator() => All().GetEnumerator();
    }
}
