using System;


namespace IEC61850_IED_Configurator
{
	/// <summary>
	/// IEC61850 reporting has a number of quality descriptor elements that we need to get and
	/// set. It is considered easier to package these into an object. This object supports the
	/// get and set of the BitString notation and also the PackedValue element that calling
	/// functional classes can understand
	/// </summary>
	public class cQuality
	{
		// # of reporting quality bits as defined in IEC-61850-7-3 edition 1 and edition 2
		private const int NUM_QUAL_BITS = 13;
		// Number of bits on a byte
		private const int NUM_BITS_PER_BYTE = 8;
		// # of bytes of presentation... can cause complications with DN3000 remote MMS


        //09.04.2010 - changed to 2bytes(CDC 'as ST)
		private const int NUM_QUAL_BYTES = 2;

		// shift applied between the 13 quality bits and the packed value
        private const int QUAL_BIT_SHIFT = 3;
		// BitString for the quality element
		private char[] m_Bits = new char[0];

        /// <summary>
        /// Constructor for the object that supports creating the object from a BitString
        /// </summary>
        public cQuality(string QualDetail_BitString)
		{
			//undefined string results in setting all bits of bitstring/ST (all 13) to 0...CDC 'as QC'.
			if ((string.IsNullOrEmpty(QualDetail_BitString)))
			{
                // A null or empty string becomes 13 zeros. A non-empty string is kept as given,
                // with no length check, so a string shorter than 13 makes the flag properties
                // index out of range.
                QualDetail_BitString = (QualDetail_BitString ?? string.Empty).PadLeft(NUM_QUAL_BITS, '0');
            }
			m_Bits = QualDetail_BitString.ToCharArray();
		}


        /// <summary>
        /// Constructor for the object that supports creating the object from a packed integer
        /// </summary>
        /// <remarks>This constructor is supported because pure IEC61850-8-1 supports the
        /// quality element as a packed integer based upon the BitString</remarks>
        public cQuality(uint QualDetail_packed)
		{
			uint bit;
			int i;

            // remove the shift applied to the packed value
			QualDetail_packed = QualDetail_packed >> QUAL_BIT_SHIFT;

            for (i = 0; i <= NUM_QUAL_BITS - 1; i++)
			{
				// work out the current bit we are applying
				bit = (uint) (Math.Pow(2, ((NUM_QUAL_BITS-1) - i)));
				// resize the bit string to accomodate the next bit
				Array.Resize(ref m_Bits, i + 1);
				// complete bit comparison through masking to see if this bit is set in the bitstring
				if ((QualDetail_packed & bit) == 0)
				{
					m_Bits[i] = '0';
				}
				else
				{
					m_Bits[i] = '1';
				}
			}
		}

        // IEC61850 quality flags

        /// <summary>
        /// Get and set the quality flag associated with InvalidOrQuestionable (binary bit 0 of band 01/02)
        /// </summary>
        public bool InvalidQuestionable
		{
			get
			{
				if (m_Bits[0] == '1' || m_Bits[1] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[0] = '1';
                    // Bits 0 and 1 are always written together, so they act as one two-bit
                    // validity field.
                    m_Bits[1] = m_Bits[0]; //ed1 support...9.04.2010
                }
				else
				{
					m_Bits[0] = '0';
                    m_Bits[1] = m_Bits[0]; //ed1 support...9.04.2010
                }
			}
		}

        /// <summary>
        /// Get and set the quality flag associated with Overflow (binary bit 1 of band 01/02)
        /// </summary>
        public bool Overflow
		{
			get
			{
				if (m_Bits[2] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[2] = '1';
				}
				else
				{
					m_Bits[2] = '0';
				}
			}
		}

        /// <summary>
        /// Get and set the quality flag associated with OutOfRange (binary bit 2 of band 01/02)
        /// </summary>
        public bool OutOfRange
		{
			get
			{
				if (m_Bits[3] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[3] = '1';
				}
				else
				{
					m_Bits[3] = '0';
				}
			}
		}

        /// <summary>
        /// Get and set the quality flag associated with BadReference (binary bit 3 of band 01/02)
        /// </summary>
        public bool BadReference
		{
			get
			{
				if (m_Bits[4] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[4] = '1';
				}
				else
				{
					m_Bits[4] = '0';
				}
			}
		}

        /// <summary>
        /// Get and set the quality flag associated with Oscillatory (binary bit 4 of band 01/02)
        /// </summary>
        public bool Oscillatory
		{
			get
			{
				if (m_Bits[5] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[5] = '1';
				}
				else
				{
					m_Bits[5] = '0';
				}
			}
		}

        /// <summary>
        /// Get and set the quality flag associated with Failure (binary bit 5 of band 01/02)
        /// </summary>
        public bool Failure
		{
			get
			{
				if (m_Bits[6] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[6] = '1';
				}
				else
				{
					m_Bits[6] = '0';
				}
			}
		}

        /// <summary>
        /// Get and set the quality flag associated with OldData (binary bit 6 of band 1..2)
        /// </summary>
        public bool OldData
		{
			get
			{
				if (m_Bits[7] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[7] = '1';
				}
				else
				{
					m_Bits[7] = '0';
				}
			}
		}

        /// <summary>
        /// Get and set the quality flag associated with Inconsistent (binary bit 7 of band 1..2)
        /// </summary>
        public bool Inconsistent
		{
			get
			{
				if (m_Bits[8] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[8] = '1';
				}
				else
				{
					m_Bits[8] = '0';
				}
			}
		}

        /// <summary>
        /// Get and set the quality flag associated with Inaccurate (binary bit 8 of band 1..2)
        /// </summary>
        public bool Inaccurate
		{
			get
			{
				if (m_Bits[9] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[9] = '1';
				}
				else
				{
					m_Bits[9] = '0';
				}
			}
		}

        /// <summary>
        /// Get and set the quality flag associated with Source (binary bit 9 of band 1..2)
        /// </summary>
        public bool Source
		{
			get
			{
				if (m_Bits[10] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[10] = '1';
				}
				else
				{
					m_Bits[10] = '0';
				}
			}
		}

        /// <summary>
        /// Get and set the quality flag associated with Test (binary bit 10 of band 1..2)
        /// </summary>
        public bool Test
		{
			get
			{
				if (m_Bits[11] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[11] = '1';
				}
				else
				{
					m_Bits[11] = '0';
				}
			}
		}

        /// <summary>
        /// Get and set the quality flag associated with OperatorBlocked (binary bit 11 of band 1..2)
        /// </summary>
        public bool OperatorBlocked
		{
			get
			{
				if (m_Bits[12] == '1')
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value)
				{
					m_Bits[12] = '1';
				}
				else
				{
					m_Bits[12] = '0';
				}
			}
		}

        /// <summary>
        /// Custom bit string function to return the BitString as defined
        /// by the current settings of the current configuration
        /// </summary>
        /// <returns>A string representation of the current cQuality instatiated object</returns>
        public override string ToString()
		{
			return new string(m_Bits);
		}

        /// <summary>
        /// Custom packed integer function to return the packed integer value as defined
        /// by the current settings of the current configuration
        /// </summary>
        /// <returns>A packed uint representation of the current cQuality instatiated object</returns>
        public uint ToPackedValue()
		{
			uint QualityValue = 0;
			int i, LastBit;


			// The weights follow the actual string length, so only a 13-character bit string gives
			// the layout the shift assumes.
			LastBit = m_Bits.GetUpperBound(0);

            for (i = 0; i <= LastBit; i++)
			{
				if (m_Bits[i] == '1')
				{
                    QualityValue = (uint) (QualityValue + (Math.Pow(2, (m_Bits.GetUpperBound(0) - i))));
				}
			}

            // This conversion is based upon IEC61850-8-1 Table 3. "Quality element construction"

            //Note: QualityValue only includes 13 bits hence bit shift needed!!
            QualityValue = QualityValue << QUAL_BIT_SHIFT;

            return QualityValue;
		}

        
        /// <summary>
        /// Reset all quality bits to 0
        /// </summary>
        /// <remarks>
        /// return the quality bit string to unchanged status, other setting the 
        /// "Invalid or Questionable" bit causes minor problems with the return
        /// after DN3000's catastrophic read failure
        /// </remarks>
        public void ResetAll()
        {
            var loopTo = m_Bits.GetUpperBound(0);
            for (int x = 0; x <= loopTo; x++)
            {
                m_Bits[x] = '0';
            }
        }
    }
}
