using System;

namespace Studio.Data.Model.Configuration
{
	/// <summary>
	/// Represents the ACUser.
	/// </summary>
	public class ACUser : AbstractDatabaseElement
	{
		#region Fields

		/// <summary>
		/// One static instance backs AnonymousUser, so changes made through it are seen by every
		/// caller.
		/// </summary>
		private static readonly ACUser mAnonymousUser = new ACUser();

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="ACUser"/> class.
		/// </summary>
		/// <param name="id">The id.</param>
		/// <param name="name">The name.</param>
		/// <param name="description">The description.</param>
		/// <param name="parent">The parent.</param>
		public ACUser(long id, string name, string description, IElement parent)
			: base(id, name, description, parent)
		{
            // New users require a password change and have no time limit. ExpiresEnd starts at the
            // creation time.
            this.ExpiresEnd = DateTime.Now;
            this.Login = string.Empty;
            this.Lastname = string.Empty;
            this.Password = string.Empty;
            this.ChPass = true;
            this.NoTimeLimit = true;
            this.ExpiresEnd = DateTime.Now;
            this.Elements = EmptyCollection.Instance;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ACUser"/> class.
		/// </summary>
		/// <param name="id">The id.</param>
		public ACUser(long id)
			: this(id, string.Empty, string.Empty, null)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ACUser"/> class.
		/// </summary>
		/// <param name="id">The id.</param>
		/// <param name="parent">The parent.</param>
		public ACUser(long id, IElement parent)
			: this(id, string.Empty, string.Empty, parent)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ACUser"/> class.
		/// </summary>
		/// <param name="id">The id.</param>
		/// <param name="parent">The parent.</param>
		public ACUser(long id, string name, IElement parent)
			: this(id, name, string.Empty, parent)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ACUser"/> class.
		/// </summary>
		public ACUser()
			: this(-1, string.Empty, string.Empty, null)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ACUser"/> class.
		/// </summary>
		/// <param name="parent">The parent.</param>
		public ACUser(IElement parent)
			: this(-1, string.Empty, string.Empty, parent)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ACUser"/> class.
		/// </summary>
		/// <param name="parent">The parent.</param>
		public ACUser(string name, IElement parent)
			: this(-1, name, string.Empty, parent)
		{
		}
		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets the login.
		/// </summary>
		/// <value>The login.</value>
		public string Login
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the lastname.
		/// </summary>
		/// <value>The lastname.</value>
		public string Lastname
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the password.
		/// </summary>
		/// <value>The password.</value>
		public string Password
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether this instance is buildin.
		/// </summary>
		/// <value>
		/// <c>true</c> if this instance is buildin; otherwise, <c>false</c>.
		/// </value>
		public bool IsBuildIn
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether this instance is admin.
		/// </summary>
		/// <value>
		/// <c>true</c> if this instance is admin; otherwise, <c>false</c>.
		/// </value>
		public bool IsAdmin
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the expires end.
		/// </summary>
		/// <value>The expires end.</value>
		public DateTime ExpiresEnd
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the expires end time stamp.
		/// </summary>
		/// <value>The expires end time stamp.</value>
		public int ExpiresEndTimeStamp
		{
			get
			{
				// Encodes the date as yyyymmdd, for example 15 March 2024 gives 20240315.
				return (this.ExpiresEnd.Year * 10000) +
					  (this.ExpiresEnd.Month * 100) +
					  (this.ExpiresEnd.Day);
			}

			// Decodes yyyymmdd. A zero or negative day or month becomes 1. A day or month past the
			// month's range makes the DateTime constructor throw.
			set
			{
				int _dt = value;

				int _day = _dt % 100;
				int _month = (_dt / 100) % 100;
				int _year = (_dt / 100) / 100 % 10000;

				if (_day <= 0)
				{
					_day = 1;
				}

				if (_month <= 0)
				{
					_month = 1;
				}

				// A year of 2000 or lower is replaced by the current year, so 20000101 gives 1
				// January of this year.
				if (_year <= 2000)
				{
					_year = DateTime.Now.Year;
				}

				if (_year <= 2000)
				{
					_year = 2000;
				}

				this.ExpiresEnd = new DateTime(
					_year,
					_month,
					_day);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether [chPass].
		/// </summary>
		/// <value><c>true</c> if [chPass]; otherwise, <c>false</c>.</value>
		public bool ChPass
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether [no time limit].
		/// </summary>
		/// <value><c>true</c> if [no time limit]; otherwise, <c>false</c>.</value>
		public bool NoTimeLimit
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether [isBlocked].
		/// </summary>
		/// <value><c>true</c> if [isBlocked]; otherwise, <c>false</c>.</value>
		public bool IsBlocked
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether [is hidden].
		/// </summary>
		/// <value>
		/// <c>true</c> if [is hidden]; otherwise, <c>false</c>.
		/// </value>
		public bool IsHidden
		{
		    get;
		    set;
		}

		/// <summary>
		/// Gets the anonymous user.
		/// </summary>
		/// <value>The anonymous user.</value>
		public static ACUser AnonymousUser
		{
			get
			{
				// ACLevel -2 marks the anonymous user. The names are set the first time it is
				// read.
				if (mAnonymousUser.ACLevel != -2)
				{
					mAnonymousUser.ACLevel = -2;
					mAnonymousUser.Name = "anon";
					mAnonymousUser.Lastname = "anon";
					mAnonymousUser.Login = "anon";
				}

				return mAnonymousUser;
			}
		}
	
		#endregion

		#region Public Methods

		/// <summary>
		/// Accepts the specified visitor.
		/// </summary>
		/// <param name="visitor">The visitor.</param>
		public override void Accept(IVisitor visitor)
		{
			if (visitor != null)
			{
				visitor.VisitACUser(this);
			}
		}

		/// <summary>
		/// Clones this instance.
		/// </summary>
		/// <returns>A clone.</returns>
		public override object Clone()
		{
			// The clone copies every user field, with the same database id and parent.
			return new ACUser(
				this.DatabaseId,
				this.Name, 
				this.Description,
				this.Parent)
				{
					ACLevel = this.ACLevel,
					Password = this.Password,
					Lastname = this.Lastname,
					Login = this.Login,
					ExpiresEnd = this.ExpiresEnd,
					IsBuildIn = this.IsBuildIn,
					ChPass = this.ChPass,
					NoTimeLimit = this.NoTimeLimit,
					IsBlocked = this.IsBlocked,
					IsHidden = this.IsHidden,
					IsAdmin = this.IsAdmin
				};
		}

		#endregion
	}
}
