namespace Studio.View.Module.IEC103.Dialogs
{
    /// <summary>
    /// The data point types the IEC 103 data model gives a setting (its DPType), numbered as the
    /// data model reader lists them: 1 an analog setting, 2 a 1-of-n selection table, 4 an m-of-n
    /// choice, 5 programmable logic, 6 an analog event measurement, 7 an event measurement table,
    /// 9 programmable logic for DNP.
    /// </summary>
    public enum DataPointType : uint
    {
        Data_Point_Type__Analog = 1,
        Data_Point_Type__1 = 2,
        String_Data_Point_Type = 4,
        Packed_Data_Point_Type = 5,
        System_Data_Point_Type__Analog = 6,
        System_Data_Point_Type__1 = 7,
        Enhanced_Data_Point_Type = 9
    }
}
