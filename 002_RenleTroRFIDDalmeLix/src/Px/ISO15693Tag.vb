' Holds the system information reported for an ISO 15693 tag, on top of the base tag's UID and
' timestamps. The raw fields are plain storage filled in by whatever parses the reader's reply.
' Block size and block count are kept in their stored minus-one form, and the Actual and
' TotalMemory properties work out usable sizes from them.
Imports RenleTro.RFID.ISO15693

Namespace Px
    Public Class ISO15693Tag
        Inherits RFIDTag

        Private mInfoFlags As InfoFlag
        Private mDSFID As Byte
        Private mAFI As Byte
        Private mICRef As Byte
        Private mNumBlocks As Byte
        ''' <summary>
        ''' This is the raw byte as reported, which is one less than the real number of bytes per
        ''' block.
        ''' </summary>
        Private mBlockSize As Byte
        Public ReadOnly Property ActualBlockSize() As Byte
            Get
                ' For example, a stored 3 gives 4-byte blocks. The sum is computed as an Integer
                ' and then narrowed back to Byte.
                Return CType(mBlockSize + 1, Byte)
            End Get
        End Property
        Public ReadOnly Property ActualNumBlocks() As Integer
            Get
                ' A tag of 256 blocks stores 255.
                Return mNumBlocks + 1
            End Get
        End Property
        Public ReadOnly Property TotalMemory() As Integer
            Get
                ' Both factors are widened to Integer, so the product cannot overflow Byte
                ' arithmetic. For example, NumBlocks 27 and BlockSize 3 give 28 × 4 = 112 bytes,
                ' and 256 blocks of 32 bytes give 8192.
                Return CInt(ActualBlockSize) * CInt(ActualNumBlocks)
            End Get
        End Property
        Public Property InformationFlag() As InfoFlag
            Get
                Return mInfoFlags
            End Get
            Set(ByVal value As InfoFlag)
                mInfoFlags = value
            End Set
        End Property
        Public Property DSFID() As Byte
            Get
                Return mDSFID
            End Get
            Set(ByVal value As Byte)
                mDSFID = value
            End Set
        End Property
        Public Property AFI() As Byte
            Get
                Return mAFI
            End Get
            Set(ByVal value As Byte)
                mAFI = value
            End Set
        End Property
        Public Property ICRef() As Byte
            Get
                Return mICRef
            End Get
            Set(ByVal value As Byte)
                mICRef = value
            End Set
        End Property
        Public Property NumBlocks() As Byte
            Get
                Return mNumBlocks
            End Get
            Set(ByVal value As Byte)
                mNumBlocks = value
            End Set
        End Property
        Public Property BlockSize() As Byte
            Get
                Return mBlockSize
            End Get
            Set(ByVal value As Byte)
                mBlockSize = value
            End Set
        End Property
    End Class
End Namespace
