Namespace Rtf
  ''' <summary>
  ''' Represents the translation mode to use when converting between sections.
  ''' </summary>
  Public Enum TranslationModeEnum
    ''' <summary>
    ''' Implicit values 0 to 2; rtfTranslateNone is the zero default.
    ''' </summary>
    rtfTranslateNone
    rtfTranslateFonts
    rtfTranslateAll
  End Enum
End Namespace
