using SR.Services.WebAPI.Data;

namespace SR.Services.WebAPI.Contracts
{
    /// <summary>
    ///     Manage a User bookmarks.
    /// </summary>
    public interface IBookMarkController
    {
        /// <summary>
        ///     Deletes the User BookMark.
        /// </summary>
        /// <param name="reference">The product reference</param>
        /// <param name="serialNumber">The product serial number</param>
        void Delete(string reference, string serialNumber);

        /// <summary>
        ///     Retrieves the <see cref="BookMark">BookMarks</see> and the <see cref="BookMarkListResult.History">History</see>
        /// </summary>
        /// <returns>A <see cref="BookMarkListResult">list of BookMarks and a list of History</see></returns>
        BookMarkListResult List();

        /// <summary>
        ///     Saves the <see cref="BookMark">BookMark</see>
        /// </summary>
        /// <param name="bookMark"><see cref="BookMark">BookMark</see> to save</param>
        void Post(BookMark bookMark);

        /// <summary>
        ///     Updates the User BookMark name.
        /// </summary>
        /// <param name="bookMark">The <see cref="BookMark">BookMark</see> you wish to update, with its new name.</param>
        void Put(BookMark bookMark);
    }
}
