' UseSharedDatabase is an alias of CustomSharedDb, so both names have the same value, zero.
Option Strict On
Option Explicit On

Namespace Legacy
  Public Enum OptionEnum
    CustomSharedDb
    UseSharedDatabase = CustomSharedDb
  End Enum
End Namespace
