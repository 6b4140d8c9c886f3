/*
 * Reads one memory cell record from the instrument EEPROM at a caller-given address and decodes
 * the stored wavelengths, powers, references and return-loss values. TransferMemCell reads the
 * header byte: bit 2 marks a cell as present, bits 5 to 7 give its type, bits 0 and 1 give the
 * wavelength count on firmware 500 or later, and bit 4 gives the two-way role for type 6. The type
 * sets the record size, and the buffer is then filled by a burst read or byte by byte. The getters
 * return 0 unless a cell was transferred and wavelengthId is below the count, then pick byte
 * offsets by type.
 */
using System;

public class netMemCell
{
    WELRAVIO.welraVio m_pWelraVio;

    /// <summary>
    /// 100 bytes holds the largest record, type 6 with four wavelengths: 4 × 23 + 5 = 97 bytes.
    /// </summary>
    byte[] Spaces;
    int MemType;
    int MemSize;
    bool MemMapped;
    /// <summary>
    /// Set only for type 6 records, and read only by the type 6 branches of the getters.
    /// </summary>
    bool BiMaster;
    bool MemTransferred;
    /// <summary>
    /// Bounds wavelengthId in every per-wavelength getter; it is reset to 0 at the start of each
    /// transfer.
    /// </summary>
    int LambdaCount;

    public netMemCell()
    {
        m_pWelraVio = null;
        MemTransferred = false;
        Spaces = new byte[100];
        MemType = 0;   // MC_EMPTY
        BiMaster = false;
        LambdaCount = 0;
    }
    public void Init(WELRAVIO.welraVio pWelraVio)
    {
        m_pWelraVio = pWelraVio;
    }

    //      Return (Succeeded/True) == Eprom[ EEaddr & 0x04 ] == 0 || MemCell is identified and accurately transfered     
    public bool TransferMemCell(uint EEaddr) 
    {
        // These are reset first, so an absent, unknown or failed cell leaves the getters returning
        // zero.
        MemTransferred = false;
        MemSize = 0;
        LambdaCount = 0;
        if (m_pWelraVio == null)
            return false;
            
        Spaces[0] = m_pWelraVio.ReadEEPromByte(EEaddr);   // First Byte

        // A missing cell is success, yet MemTransferred stays false, so every getter returns zero.
        if ((Spaces[0] & 0x04) == 0)    // No MemCell installed         
            return true;    // No Error, there is just no cell to transfer  

        // Example: header 0xC6 has bit 2 set, type (0xC6 >> 5) & 7 = 6, count (0xC6 & 3) + 1 = 3
        // on firmware 500 or later, and bit 4 clear, which gives a record size of 3 × 23 + 5 = 74.
        MemType = (Spaces[0] >> 5) & 7;   // Get Memory Cell Type ID ( bit #5,6 & 7 )
        // Older firmware has no count bits, so the count is fixed at 2.
        if (m_pWelraVio.GetFirmwareVersion() >= 500)
            LambdaCount = (Spaces[0] & 3) + 1 ;
        else
            LambdaCount = 2;
        switch (MemType)
        {
            // Types 1 to 4 hold one wavelength and a fixed size, overriding the count taken from
            // the header.
            case 1:
                MemSize = 6;     
                LambdaCount = 1;
                break;      
            case 2:
                MemSize = 8;     
                LambdaCount = 1;
                break;      
            case 3:
                MemSize = 10;    
                LambdaCount = 1;
                break;
            case 4:
                MemSize = 12;    
                LambdaCount = 1;
                break;
            case 5:
                // Five header bytes plus 7 bytes per wavelength; two wavelengths give 19 bytes.
                MemSize = LambdaCount * 7 + 5;
                break;
            case 6:
                // Each wavelength block is 23 bytes: a wavelength code at 5, then two pairs each
                // for source power (6, 8), reference (10, 12), power reading (14, 16), return loss
                // (18, 20) and RL offset (22, 24), all shifted by 23 × wavelengthId.
                MemSize = LambdaCount * 23 + 5;
                BiMaster = ((Spaces[0] & 0x10) > 0) ? true : false;    // Get Bi  Direction Type ID ( bit #4 )
                break;
            default:
                // Types 0 and 7 fail the transfer.
                return false;
        }

        // The length passed is MemSize divided by 3 and rounded up, for example (74 + 2) / 3 = 25;
        // the largest record gives 33, which fits a byte.
        if (!m_pWelraVio.ReadEEPromData(Spaces, (byte)((MemSize + 2) / 3)))     // Burst Read
        {
            // The fallback keeps the header already in byte 0 and reads bytes 1 to MemSize - 1
            // from consecutive addresses.
            for (int i = 1; i < MemSize; i++)
                Spaces[i] = m_pWelraVio.ReadEEPromByte(EEaddr + (uint)i);        // Read Individual bytes

            // On this path, on firmware 411 or older, bytes 1 and 2 become 0, and these feed the
            // second argument of Codebyte2Wavelength in GetWavelength.
            if (m_pWelraVio.GetFirmwareVersion() <= 411)
            {
                Spaces[1] = 0;
                Spaces[2] = 0;
            }
        }

        // Set after either read path; the individual byte reads return no status to check.
        MemTransferred = true;
        return true;
    }

    public Byte GetType()
    {
        // MemType is not cleared before the presence check, so after an absent cell it still holds
        // the previous cell's type, or 0 if none was read.
        return (Byte)MemType;
    }

    public Byte GetCount()
    {
        return (Byte)LambdaCount;
    }

    public UInt32 GetRemoteSerialNo()
    {
        if (!MemTransferred)
            return 0;
        switch (MemType) 
        {
            case 4:                     
            case 5:    
            case 6:
                // putting contents of spaces into an unint
                return ((UInt32)Spaces[3] << 8) | Spaces[4];    // Remote Serial Number MSB { byte#3 then byte#4 }
            default:
                return 0;
        }
    }

    public double GetWavelength(Byte wavelengthId)
    {
        if (!MemTransferred)
            return 0.0;
        // LambdaCount is an int, so with a count of 0 the bound is -1 and every id is rejected.
        if (wavelengthId > LambdaCount - 1)
            return 0.0;
        switch (MemType) 
        {
            case 1:                     
            case 2:  
            case 3:
                // Types 1 to 3 hold one wavelength, and their code lies in bytes 3 and 1.
                return Module1.Codebyte2Wavelength(Spaces[3], Spaces[1]);
            case 4:
                return Module1.Codebyte2Wavelength(Spaces[5], Spaces[1]);
            case 5:
                // Type 5 codes sit 7 bytes apart (5, 12, 19, 26); ids 0 and 1 take their second
                // argument from the low and high parts of byte 1, and ids 2 and 3 from byte 2.
                switch (wavelengthId)
                {
                    case 0:
                        return Module1.Codebyte2Wavelength(Spaces[5], (byte)(Spaces[1] & 0x7));
                    case 1:
                        return Module1.Codebyte2Wavelength(Spaces[12], (byte)(Spaces[1] >> 4));
                    case 2:
                        return Module1.Codebyte2Wavelength(Spaces[19], (byte)(Spaces[2] & 0x7));
                    case 3:
                        return Module1.Codebyte2Wavelength(Spaces[26], (byte)(Spaces[2] >> 4));
                    default:
                        break;
                }
                break;
            case 6:     // MC_BASICBI
                // Same scheme as type 5, but with codes 23 bytes apart at 5, 28, 51 and 74.
                switch (wavelengthId)
                {
                    case 0:
                        return Module1.Codebyte2Wavelength(Spaces[5], (byte)(Spaces[1] & 0x7));
                    case 1:
                        return Module1.Codebyte2Wavelength(Spaces[28], (byte)(Spaces[1] >> 4));
                    case 2:
                        return Module1.Codebyte2Wavelength(Spaces[51], (byte)(Spaces[2] & 0x7));
                    case 3:
                        return Module1.Codebyte2Wavelength(Spaces[74], (byte)(Spaces[2] >> 4));
                    default:
                        break;
                }
                break;
                        
        }
        return 0.0;
    }

    public bool GetModulation()
    {
        if (!MemTransferred)
            return false;
        switch (MemType) 
        {
            case 1:                     
                // Only type 1 carries this flag, in bit 7 of byte 4; the same bytes 4 and 5 also
                // hold its remote source power.
                return  (0 != (Spaces[4] & 0x80)) ? true : false;
            default:
                break;
        }
        return false;
    }

    public double GetRemoteSourcePower(Byte wavelengthId)   
    {
        if (!MemTransferred)
            return 0.0;
        if (wavelengthId > LambdaCount - 1)
            return 0.0;
        switch (MemType) 
        {
            case 1:                     
                return Module1.ConvertModFix(Spaces[4], Spaces[5]);
            case 2:
            case 3:
                return 0.0;
            case 4:
                return Module1.SpecialSigned2Double(Spaces[6], Spaces[7]);
            case 5:
                int pos5 = (wavelengthId * 7) + 6;
                // Example: id 1 reads bytes 13 and 14.
                return Module1.SpecialSigned2Double(Spaces[pos5], Spaces[pos5 + 1]);
            case 6:
                int pos6 = (wavelengthId * 23) + 6;
                // A master reads bytes 8/9 and a slave reads 6/7 in block 0; no local source power
                // getter exists for this cell.
                if (BiMaster)
                    pos6 += 2;
                return Module1.SpecialSigned2Double(Spaces[pos6], Spaces[pos6 + 1]);
                        
            default:
                break;
        }
        return 0.0;
    }

    public double GetLocalReference(Byte wavelengthId) 
    {
         if (!MemTransferred)
            return 0.0;
        if (wavelengthId > LambdaCount - 1)
            return 0.0;
        switch (MemType) 
        {
            case 1:
                return 0.0;
            case 2:                     
                return Module1.SpecialSigned2Double(Spaces[6], Spaces[7]);
            case 3:
                return 0.0;
            case 4:
                return Module1.SpecialSigned2Double(Spaces[10], Spaces[11]);
            case 5:
                int pos5 = (wavelengthId * 7) + 10;
                return Module1.SpecialSigned2Double(Spaces[pos5], Spaces[pos5 + 1]);
            case 6:
                int pos6 = (wavelengthId * 23) + 10;
                // The two-way getters in this class pair up this way: local adds 2 when the unit
                // is not master and remote adds 2 when it is. For id 0, a master reads local at
                // 10/11 and remote at 12/13, and a slave the reverse.
                if (!BiMaster)
                    pos6 += 2;
                return Module1.SpecialSigned2Double(Spaces[pos6], Spaces[pos6 + 1]);
                
            default:
                break;
        }
        return 0.0;
    }

    public double GetRemoteReference(Byte wavelengthId) 
    {
         if (!MemTransferred)
            return 0.0;
        if (wavelengthId > LambdaCount - 1)
            return 0.0;
        switch (MemType) 
        {
            case 6:
                int pos6 = (wavelengthId * 23) + 10;
                if (BiMaster)
                    pos6 += 2;
                return Module1.SpecialSigned2Double(Spaces[pos6], Spaces[pos6 + 1]);
                
            default:
                break;
        }
        return 0.0;
    }

    public double GetLocalPowerReading(Byte wavelengthId) 
    { 
        if (!MemTransferred)
            return 0.0;
        if (wavelengthId > LambdaCount - 1)
            return 0.0;
        switch (MemType) 
        {
            case 1:
                return 0.0;
            case 2:                     
                return Module1.ConvertModFix(Spaces[4], Spaces[5]);
            case 3:
                return 0.0;
            case 4:
            case 5:
                // Type 4 has a count of 1, so it takes only id 0 and reads bytes 8 and 9 with the
                // type 5 formula.
                int pos4 = (wavelengthId * 7) + 8;
                return Module1.ConvertModFix(Spaces[pos4], Spaces[pos4 + 1]);
            case 6:
                int pos6 = (wavelengthId * 23) + 14;
                if (!BiMaster)
                    pos6 += 2;
                // Type 6 decodes with SpecialSigned2Double, while types 2, 4 and 5 use
                // ConvertModFix.
                return Module1.SpecialSigned2Double(Spaces[pos6], Spaces[pos6 + 1]);
                
            default:
                break;
        }
        return 0.0;
    }

    public double GetRemotePowerReading(Byte wavelengthId)
    {
        if (!MemTransferred)
            return 0.0;
        if (wavelengthId > LambdaCount - 1)
            return 0.0;
        switch (MemType) 
        {
            case 6:
                int pos6 = (wavelengthId * 23) + 14;
                if (BiMaster)
                    pos6 += 2;
                return Module1.SpecialSigned2Double(Spaces[pos6], Spaces[pos6 + 1]);
                
            default:
                break;
        }
        return 0.0;
    }

    public double GetLocalReturnLoss(Byte wavelengthId) // Local unit offset
    { 
        if (!MemTransferred)
            return 0.0;
        if (wavelengthId > LambdaCount - 1)
            return 0.0;
        switch (MemType) 
        {
            // Type 3 stores one return-loss value in bytes 4 and 5 and its offset in bytes 6 and
            // 7.
            case 3:                               
                return Module1.ConvertModFix(Spaces[4], Spaces[5]);
            case 6:
                int pos6 = (wavelengthId * 23) + 18;
                if (!BiMaster)
                    pos6 += 2;
                return Module1.SpecialSigned2Double(Spaces[pos6], Spaces[pos6 + 1]);
                
            default:
                break;
        }
        return 0.0;
    }
    public double GetRemoteReturnLoss(Byte wavelengthId)       
    {
        if (!MemTransferred)
            return 0.0;
        if (wavelengthId > LambdaCount - 1)
            return 0.0;
        switch (MemType) 
        {
            case 6:
                int pos6 = (wavelengthId * 23) + 18;
                if (BiMaster)
                    pos6 += 2;
                // Example: id 2 on a master reads 2 × 23 + 18 + 2 = 66 and 67.
                return Module1.SpecialSigned2Double(Spaces[pos6], Spaces[pos6 + 1]);
                
            default:
                break;
        }
        return 0.0;
    }
    public double GetLocalRLOffset(Byte wavelengthId) 
    { 
        if (!MemTransferred)
            return 0.0;
        if (wavelengthId > LambdaCount - 1)
            return 0.0;
        switch (MemType) 
        {
            case 3:                     
                return Module1.SpecialSigned2Double(Spaces[6], Spaces[7]);
            case 6:
                int pos6 = (wavelengthId * 23) + 22;
                if (!BiMaster)
                    pos6 += 2;
                // The highest pair read is id 3 on a slave, at 3 × 23 + 24 = 93 and 94, inside the
                // 97-byte record.
                return Module1.SpecialSigned2Double(Spaces[pos6], Spaces[pos6 + 1]);
                
            default:
                break;
        }
        return 0.0;
    }
    public double GetRemoteRLOffset(Byte wavelengthId) 
    {
        if (!MemTransferred)
            return 0.0;
        if (wavelengthId > LambdaCount - 1)
            return 0.0;
        switch (MemType) 
        {
            case 6:
                int pos6 = (wavelengthId * 23) + 22;
                if (BiMaster)
                    pos6 += 2;
                return Module1.SpecialSigned2Double(Spaces[pos6], Spaces[pos6 + 1]);
            default:
                break;
        }
        return 0.0;
    }
    public void Release() 
    {
        // Only finalization is suppressed; the buffer and the instrument object stay referenced.
        GC.SuppressFinalize(this);
    }
}
