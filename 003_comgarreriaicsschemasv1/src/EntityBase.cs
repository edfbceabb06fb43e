/*
 * Empty serializable generic base that generated schema classes like deliveryInfo extend.
 */
namespace com.garreria.ics.schemas.v1 {
    using System;


	[Serializable()]
	public abstract class EntityBase<T> {
	}
}
