''' <summary>
''' Lists signed and unsigned integer kinds from Int8 to UInt64, plus Single and Double.
''' </summary>
Public Enum IntegerType

  Int8

  UInt8

  Int16

  UInt16

  Int24

  UInt24

  Int32

  UInt32

  Int40

  UInt40

  Int48

  UInt48

  Int56

  UInt56

  Int64

  UInt64

  [Single]

  [Double]

End Enum
