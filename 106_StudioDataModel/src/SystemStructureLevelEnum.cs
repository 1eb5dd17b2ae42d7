namespace Studio.Data.Model
{
    /// <summary>
    /// Типы уровней в дереве
    /// </summary>
    public enum SystemStructureLevelEnum
    {
        /// <summary>
        /// Уровень Система
        /// </summary>
        System,
        /// <summary>
        /// Уровень Подстанция
        /// </summary>
        Substation,
        /// <summary>
        /// Уровень Напряжение
        /// </summary>
        VoltageLevel,
        /// <summary>
        /// Уровень Присоединение
        /// </summary>
        Bay,
        /// <summary>
        /// Уровень Устройство
        /// </summary>
        Element
    };
}
