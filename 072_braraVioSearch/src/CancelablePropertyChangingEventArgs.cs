/*
 * Carries a property's name with its old and new values; only Handled can be set after
 * construction, and it starts false.
 */
namespace braraVio.Search
{
	public class CancelablePropertyChangingEventArgs<T>
	{
		public string PropertyName { get; private set; }
		public bool Handled { get; set; }
		public T OldValue { get; private set; }
		public T NewValue { get; private set; }

		public CancelablePropertyChangingEventArgs(string propertyName, T oldValue, T newValue)
		{
			PropertyName = propertyName;
			OldValue = oldValue;
			NewValue = newValue;
		}

	}
}
