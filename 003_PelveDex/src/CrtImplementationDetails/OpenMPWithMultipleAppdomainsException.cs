/*
 * An exception type with no members of its own, only a public parameterless constructor and the
 * protected serialization constructor that [Serializable] exceptions use when they are
 * deserialized.
 */
#nullable disable
namespace CrtImplementationDetails;

using System;
using System.Runtime.Serialization;

[Serializable]
internal class OpenMPWithMultipleAppdomainsException : Exception
{
    protected OpenMPWithMultipleAppdomainsException(SerializationInfo info, StreamingContext context) : base(info, context)
    {
    }

    public OpenMPWithMultipleAppdomainsException()
    {
    }
}
