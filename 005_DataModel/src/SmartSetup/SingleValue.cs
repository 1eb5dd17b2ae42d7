using System.Xml.Serialization;

namespace DataModel.SmartSetup
{
    /// <summary>
    /// Конкретное значение, описывающее значение которое нужно установить в устройство — адрес, индекс, длина, содержимое
    /// </summary>
    public class SingleValue
    {
        #region Properties

        /// <summary>
        /// Адрес
        /// </summary>
        [XmlAttribute("epfield")]
        public string Epfield;
        /// <summary>
        /// Команда, с которой будет выполнена запись
        /// </summary>
        [XmlAttribute("command")]
        public string Command;
        /// <summary>
        /// Индикатор того, что данное значение нужно проверить на равенство устройству
        /// </summary>
        [XmlAttribute("chk")]
        public string Chk;
        /// <summary>
        /// Ярлык для индикации что с этим значением непосредственно взаимодействует пользователь (не совместимо с chk)
        /// </summary>
        [XmlAttribute("com_label")]
        public string ComLabel;
        /// <summary>
        /// Тип записываемого значения (например для отображения строкового представления)
        /// </summary>
        [XmlAttribute("valueType")]
        public string ValueType;
        /// <summary>
        /// Диапазон в котором можно записывать данное значение
        /// </summary>
        [XmlAttribute("range")]
        public string Range;
        /// <summary>
        /// Длина записываемого значения
        /// </summary>
        [XmlAttribute("length")]
        public string Length;
        /// <summary>
        /// Непосредственно записываемое значение
        /// </summary>
        [XmlText(Type = typeof(string))]
        public string Value;

        /// <summary>
        /// Only the exact lowercase text "yes" enables the check; "Yes", "true" or a missing
        /// attribute give false. All other attributes stay unparsed strings here.
        /// </summary>
        [XmlIgnore]
        public bool WithCheck => Chk == "yes";

        #endregion
    }
}
