' Declares marking a first set and fetching the next one, with a Boolean result.
Option Explicit On
Option Infer Off
Option Strict On

Public Interface IMultipleSets
    Sub MarkAsFirstSet()
    Function GetNextSet() As Boolean
End Interface
