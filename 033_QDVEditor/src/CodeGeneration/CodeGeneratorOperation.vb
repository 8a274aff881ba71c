' Operation kinds for code generation steps; None is the default value.
Namespace CodeGeneration
Enum CodeGeneratorOperation
    None
    Insert
    Delete
    MoveCursor
End Enum
End Namespace
