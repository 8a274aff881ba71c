''' <summary>
''' Column data types coded 0 to 10; Text, Number, Series, Logical, DateTime and SubData_OneToMany
''' reuse the type_ codes, so each equals its counterpart.
''' </summary>
Public Enum PMColumnType
    type_none = 0
    type_varchar = 1
    type_integer = 2
    type_float = 3
    type_date = 4
    type_tablelink = 5
    type_multipletablelink = 6
    type_memo = 7
    type_boolean = 8
    Text = type_varchar
    Number = type_integer
    Series = type_tablelink
    Logical = type_boolean
    DateTime = type_date
    SubData_OneToMany = type_multipletablelink
    Blob = 9
    SpecialColumnData = 10
End Enum
