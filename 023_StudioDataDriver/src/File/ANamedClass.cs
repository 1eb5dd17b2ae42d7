/*
 * Holds a name and a lookup key, where the key defaults to the first name assigned unless it was
 * set beforehand.
 */
namespace Studio.Data.Driver.File
{
    public class ANamedClass
    {
        public ANamedClass()
        {
        }

        string m_strKey;
        public string  Name
        {
            get
            {
                return m_strName;
            }
            // Once the key is non-empty, later name changes leave it as it is.
            set
            {
                m_strName = value;
                
                if ( string.IsNullOrEmpty(m_strKey ) )
                {
                    m_strKey = value;
                }
            }
        }

        string m_strName;
        public string Key
        {
            set
            {
                m_strKey = value;
            }
            get
            {
                return m_strKey;
            }
        }
    }
}
