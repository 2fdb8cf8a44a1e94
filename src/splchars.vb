''' <summary>
''' Character codes of the special characters that a column flagged COL_DONTALLOWSPLCHAR refuses
''' (grdData_KeyPress drops a typed character whose code is a member). These are the printable
''' ASCII characters that are neither letters, digits nor the space.
''' </summary>
Public Enum splchars As Integer
    Exclamation = 33
    DoubleQuote = 34
    Hash = 35
    Dollar = 36
    Percent = 37
    Ampersand = 38
    SingleQuote = 39
    OpenParenthesis = 40
    CloseParenthesis = 41
    Asterisk = 42
    Plus = 43
    Comma = 44
    Hyphen = 45
    Dot = 46
    Slash = 47
    Colon = 58
    Semicolon = 59
    LessThan = 60
    EqualTo = 61
    GreaterThan = 62
    Question = 63
    AtSign = 64
    OpenBracket = 91
    BackSlash = 92
    CloseBracket = 93
    Caret = 94
    Underscore = 95
    BackQuote = 96
    OpenBrace = 123
    Pipe = 124
    CloseBrace = 125
    Tilde = 126
End Enum
