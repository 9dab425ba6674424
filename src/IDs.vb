''' <summary>Fixed IDs of rows the program reads.</summary>
Public Class IDs
    ''' <summary>The OptionTypeID of the global options row in OptionChild.</summary>
    Public Const GlobalOption As Integer = OptionType.GlobalOption
End Class

''' <summary>The kinds of data a batch carries, as clsXmlUtility routes them.</summary>
Public Enum ML_DataType As Integer
    PrimaryMain = 0
    AcSub = 5
    InsertNewLocationCreation = 100
    ProductGrp = 101
    ProductMaster = 102
End Enum
