''' <summary>
''' One test for each part of the shared state in publicva. They share one class, so they run one
''' at a time and never see each other's changes to the module's fields half done.
''' </summary>
Public Class PublicvaTests

    ''' <summary>
    ''' Each area start must be a multiple of 64 and above the one before it, beginning from 0.
    ''' C_EEPROM_SUM is the last entry, and the image holds C_EEPROM_SUM + 1 bytes.
    ''' </summary>
    <Fact>
    Public Sub MapAreasAreAlignedAscendingAndBitMasksSetAndClearEachBit()
        Dim areas = {0, C_EEPROM_ADD_TypeFunc, C_EEPROM_ADD_CH_Band_A_CALL, C_EEPROM_ADD_CH_SaveList,
                     C_EEPROM_ADD_CH_ScanList, C_EEPROM_ADD_CH_0, C_EEPROM_ADD_CH_0_Name, C_EEPROM_SUM}
        For i = 1 To areas.Length - 1
            Assert.Equal(0, areas(i) Mod 64)
            Assert.True(areas(i) > areas(i - 1))
        Next
        Assert.Equal(C_EEPROM_SUM + 1, EEPROM_Byte.Length)

        Dim masks = {Bit0, Bit1, Bit2, Bit3, Bit4, Bit5, Bit6, Bit7}
        Dim at = C_EEPROM_ADD_CH_0_Name
        EEPROM_Byte(at) = 0
        For i = 0 To 7
            EEPROM_Byte(at) = EEPROM_Byte(at) Or masks(i)
            ' After setting bits 0 through i, the byte must equal (2 << i) - 1. For example, i = 2
            ' gives 8 - 1 = 7, and i = 7 gives 255, which still fits CByte.
            Assert.Equal(CByte((2 << i) - 1), EEPROM_Byte(at))
        Next
        Assert.Equal(AllBit, EEPROM_Byte(at))
        For i = 0 To 7
            EEPROM_Byte(at) = EEPROM_Byte(at) And Not masks(i)
        Next
        ' Clearing each mask in turn returns the byte to zero, so every mask clears exactly the
        ' bit it set.
        Assert.Equal(0, EEPROM_Byte(at))
    End Sub

    ''' <summary>
    ''' Copies a block list into Rw_EEPROM_Add_Length_List as a transfer starts, walks it with
    ''' Rw_EEPROM_Add_Length_ListIndex, and returns the addresses it moves, checking that blocks
    ''' ascend, never overlap and never cross a 64-byte boundary.
    ''' </summary>
    Private Function Walk(list(,) As UInt32) As List(Of Integer)
        ' The shared list must have at least as many rows as the plan, or this copy throws
        ' IndexOutOfRangeException.
        For row = 0 To list.GetLength(0) - 1
            Rw_EEPROM_Add_Length_List(row, 0) = list(row, 0)
            Rw_EEPROM_Add_Length_List(row, 1) = list(row, 1)
        Next
        Rw_EEPROM_Add_Length_ListSum = list.GetLength(0)
        Dim addresses As New List(Of Integer)
        Rw_EEPROM_Add_Length_ListIndex = 0
        Do While Rw_EEPROM_Add_Length_ListIndex < Rw_EEPROM_Add_Length_ListSum
            Dim address = Rw_EEPROM_Add_Length_List(Rw_EEPROM_Add_Length_ListIndex, 0)
            Dim length = Rw_EEPROM_Add_Length_List(Rw_EEPROM_Add_Length_ListIndex, 1)
            ' Each block's start must be above the last address already collected. A block that
            ' overlaps the previous one therefore fails here.
            Assert.True(addresses.Count = 0 OrElse address > addresses.Last())
            ' The first and last byte must fall in the same 64-byte block. Address 64 with length
            ' 64 passes (1 and 1). Address 60 with length 8 fails (0 and 1).
            Assert.Equal(address \ 64, (address + length - 1) \ 64)
            addresses.AddRange(Enumerable.Range(address, length))
            Rw_EEPROM_Add_Length_ListIndex += 1
        Loop
        Return addresses
    End Function

    <Fact>
    Public Sub TransferPlansCoverTheirAreasInWholeBlocks()
        ' The read plan must yield 0 to C_EEPROM_SUM - 1 in order with no gaps. The image's final
        ' byte lies outside it.
        Assert.Equal(Enumerable.Range(0, C_EEPROM_SUM), Walk(R_EEPROM_Add_Lendgth_List))
        ' The write plan moves bytes 12 and 13, then everything from 1024 up to C_EEPROM_SUM - 1.
        Assert.Equal({12, 13}.Concat(Enumerable.Range(1024, C_EEPROM_SUM - 1024)), Walk(W_EEPROM_Add_Lendgth_List))
        Assert.Equal(Enumerable.Range(0, 128), Walk(RPassword_EEPROM_Add_Lendgth_List))
        Assert.Equal(Enumerable.Range(0, 128), Walk(WPassword_EEPROM_Add_Lendgth_List))
    End Sub

    <Fact>
    Public Sub CommandFramesCarryTheirCheckAndRepliesMatchTheirKind()
        Dim codes As New List(Of Byte)
        For Each frame In {Tx_Connect, Tx_GetBandMsg, Tx_MSCommFinish, Rx_GetBandMsg}
            Assert.Equal(New Byte() {&H2, &H23}, frame.Take(2))
            ' CInt widens the first byte before the addition, so the sum cannot overflow Byte.
            Assert.Equal(&H1DB, CInt(frame(2)) + frame(3))
            codes.Add(frame(2))
        Next
        ' Every command code in the listed frames must be unique.
        Assert.Equal(codes.Count, codes.Distinct().Count())
        For Each frame In {Tx_Connect, Tx_GetBandMsg, Tx_MSCommFinish}
            Assert.Equal(&H3, frame.Last())
        Next
        For Each reply In {Rx_Password_OK, Rx_MSCommFinish_OK, Rx_CRC_DATA_OK}
            Assert.Equal(Rx_Connect_OK, reply)
        Next
        Assert.Equal(Rx_Password_Error, Rx_CRC_DATA_Error)
        Assert.NotEqual(Rx_Connect_OK, Rx_CRC_DATA_Error)
        Assert.Equal(ReceivedDataBuf.Length, SendDataBuf.Length)
        ' A buffer must fit a whole 64-byte block together with the length of the connect frame.
        Assert.True(SendDataBuf.Length > 64 + Tx_Connect.Length)
        Assert.True(C_MSCommTimeOut_Tx_Connect > C_MSCommTimeOut_Frame)
    End Sub

    <Fact>
    Public Sub EveryBandRangeRunsUpFromMinToMax()
        Assert.True(C_Min_FM_Freq < C_Max_FM_Freq)
        Assert.True(C_Min_AIR_Freq < C_Max_AIR_Freq)
        ' Each table is indexed by C_Min and C_Max in its second dimension.
        For Each table In {AMFreqRang, RxFreqRang, TxFreqRang}
            Assert.Equal(2, table.GetLength(1))
            For row = 0 To table.GetLength(0) - 1
                Assert.True(table(row, C_Min) < table(row, C_Max))
            Next
        Next
        Assert.Equal(RxFreqRang.GetLength(0), TxFreqRang.GetLength(0))
    End Sub

    <Fact>
    Public Sub FiveToneStandardsHaveSixteenDistinctTonesAndOneMessageRow()
        Assert.Equal(_5ToneDefaultFreqTab.GetLength(0), _5ToneDefaultMsgTab.GetLength(0))
        Assert.Equal(16, _5ToneDefaultFreqTab.GetLength(1))
        For standard = 0 To _5ToneDefaultFreqTab.GetLength(0) - 1
            Dim row = standard
            ' The row is copied into a fresh local for the lambdas. Zero entries are dropped, so
            ' only the tones that are set must be distinct.
            Dim tones = Enumerable.Range(0, 16).Select(Function(i) _5ToneDefaultFreqTab(row, i)).Where(Function(f) f <> 0)
            Assert.Equal(tones.Count(), tones.Distinct().Count())
        Next
    End Sub

End Class
