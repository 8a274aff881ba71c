''' <summary>
''' Gives each sheet kind a fixed integer code from 1 to 16, declared out of code order. The
''' upper-case names are aliases with the same values, so they compare equal, and converting such a
''' value to text may give either name.
''' </summary>
Public Enum NativeSheetType
    Summary = 1
    Currencies = 16
    Material_Set_Of_Field = 2
    Workforce_Set_Of_Field = 3
    Material_Time_Frame = 4
    Workforce_Time_Frame = 5
    Families = 6
    Planner = 7
    CashData = 8
    Manufacturers = 9
    Suppliers = 10
    User_Defined_Fields = 11
    Custom_Columns = 12
    List_Box = 13
    Names = 14
    Wbs = 15
    ' Names the user API implementation (014) uses for these values.
    MATERIAL = Material_Set_Of_Field
    WORKFORCE = Workforce_Set_Of_Field
    TIMEFRAMEM = Material_Time_Frame
    TIMEFRAMEW = Workforce_Time_Frame
    USERDEFINEDFIELDS = User_Defined_Fields
    CUSTOMCOLUMNS = Custom_Columns
    LIST = List_Box
End Enum
