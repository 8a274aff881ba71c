''' <summary>
''' Numbering components: group name, user login, date patterns in several field orders, or fixed
''' text.
''' </summary>
Public Enum NumerationOption
    None = 0
    Aucun
    NomDuGroupe
    LoginDeLUtilisateur
    MM_AA
    MM_AAAA
    JJ_MM_AA
    JJ_MM_AAAA
    MMAA
    MMAAAA
    JJMMAA
    JJMMAAAA
    JJ
    MM
    AA
    AAAA
    MM_DD_YYYY
    MM_DD_YY
    YYYY_MM_DD
    YY_MM_DD
    FixedText
End Enum
