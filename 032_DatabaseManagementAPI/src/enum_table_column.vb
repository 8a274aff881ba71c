''' <summary>
''' Members take implicit values from 0, so inserting or reordering any member renumbers every
''' later one.
''' </summary>
Public Enum UseWhat
    numeric
    text
    excel
    word
    anyfile
    formula
    datum
    list
    real = numeric
    number = numeric
    Content = numeric
    common = numeric
    NoUseWhat = numeric
End Enum

''' <summary>
''' Nothingg is 0, so an unset WhichTotal defaults to it.
''' </summary>
Public Enum WhichTotal
    Nothingg ' to allow users to insert value when in Estimate view and on rows with a IsTotal ( ie IDTypeRow 7 and 8 

    Sum ' sum of cells from row below until the next IsTotal 
    Result 'result of the formula value is put in IsTotal cell
    None = Nothingg
End Enum

Public Enum Gender
    None
    Mister
    Misses
    Miss
    Master
End Enum
Public Enum Language
    English
    Dutch
End Enum
Public Enum Alignment
    General ' default Format based on content. With dates and numbers gets right alignment
    Left
    Center
    Right
    Justify
End Enum
