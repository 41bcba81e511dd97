Namespace Exceptions
  ''' <summary>
  ''' Implicit values run 0 to 3, so an unset severity reads as Unexpected.
  ''' </summary>
  Public Enum ErrorSeverityEnum
    ''' <summary>An unexpected error.</summary>
    Unexpected

    ''' <summary>A critical error.</summary>
    Critical

    ''' <summary>A non-critical or recoverable error.</summary>
    Warning

    ''' <summary>Informational error. Worst case is shown for compound errors.</summary>
    Information
  End Enum
End Namespace
