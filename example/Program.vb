''' <summary>
''' Does with the shared state what a read form does: plans a full read, walks it block by block,
''' marks a bit in the image and shows the figures a form would show.
''' </summary>
Module Program

    Sub Main()
        Dim blocks = R_EEPROM_Add_Lendgth_List.GetLength(0)
        For row = 0 To blocks - 1
            Rw_EEPROM_Add_Length_List(row, 0) = R_EEPROM_Add_Lendgth_List(row, 0)
            Rw_EEPROM_Add_Length_List(row, 1) = R_EEPROM_Add_Lendgth_List(row, 1)
        Next
        Rw_EEPROM_Add_Length_ListSum = blocks

        Dim planned = 0
        Rw_EEPROM_Add_Length_ListIndex = 0
        Do While Rw_EEPROM_Add_Length_ListIndex < Rw_EEPROM_Add_Length_ListSum
            planned += Rw_EEPROM_Add_Length_List(Rw_EEPROM_Add_Length_ListIndex, 1)
            Rw_EEPROM_Add_Length_ListIndex += 1
        Loop

        EEPROM_Byte(C_EEPROM_ADD_CH_0) = EEPROM_Byte(C_EEPROM_ADD_CH_0) Or Bit7 Or Bit0
        EEPROM_Byte(C_EEPROM_ADD_CH_0) = EEPROM_Byte(C_EEPROM_ADD_CH_0) And Not Bit0

        Console.WriteLine("Read plan: {0} blocks, {1} bytes", Rw_EEPROM_Add_Length_ListSum, planned)
        Console.WriteLine("Byte at {0}: &H{1:X2}", C_EEPROM_ADD_CH_0, EEPROM_Byte(C_EEPROM_ADD_CH_0))
        Console.WriteLine("Type: {0}", TypeName)
        Console.WriteLine("FM: {0} to {1} MHz", C_Min_FM_Freq / 100000, C_Max_FM_Freq / 100000)
        Console.WriteLine("AIR: {0} to {1} MHz", C_Min_AIR_Freq / 100000, C_Max_AIR_Freq / 100000)
    End Sub

End Module
