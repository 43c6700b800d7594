using System;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// 提供一个撤消/重做局部改变的基类。
	/// </summary>
	public abstract class ChangeUndoManager : IUndoItem
	{
		/// <summary>
		/// All four fields are replaced on each Initialize, so one manager can be reused for
		/// another change.
		/// </summary>
		private object _sender;
		private ChangeEventArgs _args;
		private string _changeLabel;
		private bool _isCommitted;

		/// <summary>
		/// 保护的构造函数
		/// </summary>
		protected ChangeUndoManager()
		{
		}

		/// <summary>
		/// 对该撤消/重做管理器初始化。在进行提交之前，可以多次调用方法 <see cref="Initialize(object, ChangeEventArgs)"/>
		/// 进行重置。
		/// </summary>
		/// <param name="sender">
		/// 事件的源。这是引发事件的对象。
		/// </param>
		/// <param name="e">
		/// 不含任何事件数据。
		/// </param>
		/// <returns>
		/// <see cref="Initialize"/> 返回 <see langword="true"/> 表明该撤消/重做管理器已准备好进行撤消和重做。返回 <see langword="false"/> 表示该撤消/重做管理器没有初始化，如果试图执行撤消和重做将导致错误。在这种情况下应当移除该撤消/重做管理器。
		/// </returns>
		public bool Initialize (object sender, ChangeEventArgs e)
		{
			return Initialize(sender, e, null);
		}

		/// <summary>
		/// 对该撤消/重做管理器初始化。在进行提交之前，可以多次调用方法 <see cref="Initialize(object, ChangeEventArgs)"/>
		/// 进行重置。
		/// </summary>
		/// <param name="sender">
		/// 事件的源。这是引发事件的对象。
		/// </param>
		/// <param name="e">
		/// 不含任何事件数据。
		/// </param>
		/// <param name="changeLabel">
		/// 这是改变的标签。初始化时若不指定标签，那么在获取属性 <see cref="Label"/> 时将自动调用 <see cref="ToString"/> 方法获取标签。
		/// </param>
		/// <returns>
		/// <see cref="Initialize"/> 返回 <see langword="true"/> 表明该撤消/重做管理器已准备好进行撤消和重做。返回 <see langword="false"/> 表示该撤消/重做管理器没有初始化，如果试图执行撤消和重做将导致错误。在这种情况下应当移除该撤消/重做管理器。
		/// </returns>
		public virtual bool Initialize (object sender, ChangeEventArgs e, string changeLabel)
		{
			// Both checks run before any field is assigned. A failed call keeps the previous
			// sender, args and label.
			ValidationHelper.ValidateNotNullArgument(sender, "sender");
			ValidationHelper.ValidateNotNullArgument(e, "e");

			_sender = sender;
			_args = e;
			_changeLabel = changeLabel;

			// 先前如果已提交那么它只能撤消/重做一次。现在需要初始化为其它改变继续做准备。
			_isCommitted = false;

			// 子类可以通过返回值表明改变不能撤消。
			return true;
		}

		/// <summary>
		/// 当局部改变发生并经该撤消/重做管理器所记录之后，QuabeTro 的体系结构会调用该方法。
		/// </summary>
		public virtual void Commit ()
		{
			// Undo and Redo here do not check this flag. Subclasses call AssertIsCommitted where
			// they need it.
			_isCommitted = true;
		}

		/// <summary>
		/// 获取标签。
		/// </summary>
		public string Label
		{
			get 
			{
				// Only a null label falls back to ToString. Any other label is returned unchanged.
				return ChangeLabel == null ? ToString() : ChangeLabel;
			}
		}

		/// <summary>
		/// 判断该撤消/重做管理器与参数中的源、事件参数对象表示的改变相匹配
		/// </summary>
		/// <param name="sender">
		/// 事件的源。这是引发事件的对象。
		/// </param>
		/// <param name="e">
		/// 不含任何事件数据。
		/// </param>
		/// <returns>
		/// 该撤消/重做管理器与参数中的源、事件参数对象表示的改变相匹配返回 <see langword="true"/>；否则返回 <see langword="false"/>。
		/// </returns>
		public virtual bool Match (object sender, ChangeEventArgs e)
		{
			// Both comparisons use reference identity. An equal but distinct sender, or a new args
			// object with the same data, does not match.
			return Object.ReferenceEquals(sender, Sender) && Object.ReferenceEquals(e, EventArgs);
		}

		/// <summary>
		/// 获取事件的源。这是引发事件的对象，如果该对象没有初始化可能为 <see langword="null"/>。
		/// </summary>
		public object Sender
		{
			get { return _sender; }
		}

		/// <summary>
		/// 获取该撤消/重做管理器初始化之后所关联的事件参数，如果该撤消/重做管理器没有初始化可能为 <see langword="null"/>。
		/// </summary>
		public ChangeEventArgs EventArgs
		{
			get { return _args; }
		}

		/// <summary>
		/// 获取一个值该值表示该撤消/重做管理器是否已经初始化。
		/// </summary>
		public bool IsInitialized
		{
			// True after any successful Initialize, since Initialize rejects a null sender and
			// null args. False only before the first call.
			get { return Sender != null && EventArgs != null; }
		}

		/// <summary>
		/// 判断该撤消/重做管理器是否已经初始化。
		/// </summary>
		/// <exception cref="InvalidOperationException">
		/// 当该撤消/重做管理器没有初始化时引发异常
		/// </exception>
		protected void AssertIsInitialized ()
		{
			if (!IsInitialized)
				throw new InvalidOperationException(ResHelper.GetString("Err.ChangeUndoManagerNotInitialized"));
		}

		/// <summary>
		/// 获取一个值该值表示该改变是否已经提交。
		/// </summary>
		protected bool IsCommitted
		{
			get { return _isCommitted; }
		}

		/// <summary>
		/// 判断该撤消/重做管理器是否已经提交。
		/// </summary>
		/// <exception cref="InvalidOperationException">
		/// 当该改变没有提交时引发异常
		/// </exception>
		protected void AssertIsCommitted ()
		{
			if (!IsCommitted)
				throw new InvalidOperationException(ResHelper.GetString("Err.ChangeUndoManagerNotCommitted"));
		}

		/// <summary>
		/// 获取该改变的标签。
		/// </summary>
		protected string ChangeLabel
		{
			get { return _changeLabel; }
		}

		/// <summary>
		/// 撤消该局部改变。
		/// </summary>
		public abstract void Undo ();

		/// <summary>
		/// 重做该局部改变。
		/// </summary>
		public abstract void Redo ();
	}
}
