''' <summary>It defines the Object to map the Progress data</summary>
Friend Structure TmxProgressData
    ''' <summary>It contains the current processed number of Bytes</summary>
    Friend Current As Long
    ''' <summary>It contains the total number of Bytes pending</summary>
    Friend Total As Long
End Structure
