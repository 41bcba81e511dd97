' Row and Column are separate bits, 1 and 2, so the two can be combined into 3.
Option Strict On
Option Explicit On

Public Enum MatrixItemEnum
  Row = 1 << 0
  Column = 1 << 1
End Enum
