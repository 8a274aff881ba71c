/*
 * Holds a DbParameter's name, type, size, direction, nullability and value in plain fields. The
 * source-column members return fixed values and ignore writes. DbCommandService returns it from
 * CreateParameter and also builds copies of it that are serialized into each HTTP request. The
 * Value setter stores enum values as integers rather than as enums.
 */
using System;
using System.Data;
using System.Data.Common;

namespace LorsaTro.Server
{
    public class DbParameterService : DbParameter
    {
        private string parameterNameValue;

        private object valueVal;
        private DbType dbTypeValue;
        private int sizeValue;
        private ParameterDirection directionValue;
        private bool isNullableValue;

        public DbParameterService()
        {
            // Direction defaults to InputOutput. The copies made for requests never set it, so
            // they keep this default.
            directionValue = ParameterDirection.InputOutput;
            isNullableValue = false;
        }

        public override DbType DbType
        {
            get
            {
                return dbTypeValue;
            }

            set
            {
                dbTypeValue = value;
            }
        }

        public override ParameterDirection Direction
        {
            get
            {
                return directionValue;
            }

            set
            {
                directionValue = value;
            }
        }

        public override bool IsNullable
        {
            get
            {
                return isNullableValue;
            }

            set
            {
                isNullableValue = value;
            }
        }

        public override string ParameterName
        {
            get
            {
                return parameterNameValue;
            }

            set
            {
                parameterNameValue = value;
            }
        }

        public override void ResetDbType()
        {
        }

        public override int Size
        {
            get
            {
                return sizeValue;
            }

            set
            {
                sizeValue = value;
            }
        }

        public override string SourceColumn
        {
            get
            {
                return null;
            }

            set
            {
            }
        }

        public override bool SourceColumnNullMapping
        {
            get
            {
                return false;
            }

            set
            {
            }
        }

        public override DataRowVersion SourceVersion
        {
            get
            {
                return default;
            }

            set
            {
            }
        }

        public override object Value
        {
            get
            {
                return valueVal;
            }

            set
            {
                // A boxed enum is stored as its GetHashCode, which is always an int. For an
                // int-based enum this equals the numeric value, so a member with value 3 is stored
                // as 3. The enum type is lost, and the parameter reaches the JSON payload as a
                // plain number.
                if(value is Enum)
                {
                    valueVal = value.GetHashCode();
                    return;
                }
                // Other values, including null and byte arrays, are stored unchanged.
                valueVal = value;
            }
        }
    }
}
