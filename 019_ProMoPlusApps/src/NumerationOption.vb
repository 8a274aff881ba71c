''' <summary>
''' Numeration choices, including the date-pattern members and FixedText, implicitly numbered from 0
''' in declaration order.
''' </summary>
Public Enum NumerationOption
  None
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

  'Date :
  MM_DD_YYYY
  MM_DD_YY
  YYYY_MM_DD
  YY_MM_DD

  'Texte
  FixedText
End Enum
