' Lists the kinds of data a list column can hold, plus the many other names callers use for them.
' Each alias is set equal to one of the five base members, so an alias compares equal to its base
' value and gets the same handling.
#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary


#End Region

''' <summary>
''' Defines the various Types of data that can be displayed in a ItemControl
''' </summary>
Public Enum quavitoCciListDataTypes
    ''' <summary>
    ''' Unknown comes first, so it has the value 0 and is what an uninitialised variable of this
    ''' type holds.
    ''' </summary>
    Unknown
    Text
    [Date]
    Numeric
    [Object]
    ' The other names the callers give the types. Booleans are Object, as the row's own type detection files them.
    [String] = Text
    str = Text
    ustring = Text
    AlphaNum = Text
    TextColumn = Text
    ColString = Text
    CciTypeText = Text
    QuavitoCciText = Text
    QuavitoCci_DT_text = Text
    TmxDtaString = Text
    tmxStringType = Text
    tmxe_STRING = Text
    TMXCCILDT_STRING = Text
    ccString = Text
    clDtString = Text
    clStrng = Text
    clpString = Text
    tcldString = Text
    tcldtString = Text
    listcitext = Text
    quavitoCciStringValue = Text
    quavitoCciListTypeString = Text
    quavitoCciTypString = Text
    quavitoTypeText = Text
    DateTime = [Date]
    DataTime = [Date]
    DateTimeColumn = [Date]
    DatTmpCol = [Date]
    ccDate = [Date]
    clDate = [Date]
    clDtDate = [Date]
    cldtDateTime = [Date]
    datDateAsDate = [Date]
    tcldtDateTime = [Date]
    tmxLangDateTimeType = [Date]
    QuavitoCci_DT_date = [Date]
    TMXCCILDT_DATTIM = [Date]
    Number = Numeric
    [Integer] = Numeric
    Integer32 = Numeric
    uint = Numeric
    [Double] = Numeric
    [decimal] = Numeric
    DecimalVAT1 = Numeric
    FloatField2 = Numeric
    CurrencyCol = Numeric
    tmxDecType = Numeric
    tmxclNumber = Numeric
    tcldNumeric = Numeric
    tcldtInteger = Numeric
    ccNumber = Numeric
    clIntgr = Numeric
    clpInteger = Numeric
    cldtDecimal = Numeric
    quavitoCciIntegerValue = Numeric
    quavitoCciTypInt32 = Numeric
    QuavitoCci_DT_decimal = Numeric
    TMXCCILDT_DECIMAL = Numeric
    bool = [Object]
End Enum
