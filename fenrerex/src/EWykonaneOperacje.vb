Namespace fenrerex
    ''' <summary>
    ''' Kinds of operations written to the program's log table (glg_Rodzaj), named where the code
    ''' passes them by name. The values are the same integers the code passes and reads directly:
    ''' 100 + document type for a document header, 200 + document type for its lines.
    ''' </summary>
    Public Enum EWykonaneOperacje As Integer
        ''' <summary>Header of an order (ZK, type 16) as received and saved in the ERP; read back as glg_Rodzaj=116.</summary>
        OperacjaOryginalRMKInsERTzapisaleZK = 116
        ''' <summary>A line of that order, logged under the header's log id; read back as glg_Rodzaj IN (216,217).</summary>
        OperacjaOryginalRMKelPozINSERTPrzesylanychObrotów = 216
    End Enum
End Namespace
