// Stands in for MsgPack.Cli's serializer (MsgPack.Serialization.MessagePackSerializer), which no registry serves.
// Packs and unpacks for real by handing on to the served MessagePack package; plain classes need no attributes
// (their public fields and properties are written as a map keyed by member name).
using System.IO;
using MessagePack;
using MessagePack.Resolvers;

namespace MsgPack.Serialization
{
    public static class MessagePackSerializer
    {
        /// <summary>A serializer for objects of type T.</summary>
        public static MessagePackSerializer<T> Get<T>() => new MessagePackSerializer<T>();
    }

    public class MessagePackSerializer<T>
    {
        static readonly MessagePackSerializerOptions Options = MessagePackSerializerOptions.Standard.WithResolver(ContractlessStandardResolver.Instance);

        /// <summary>Writes objectTree to stream in MessagePack format.</summary>
        public void Pack(Stream stream, T objectTree) => global::MessagePack.MessagePackSerializer.Serialize(stream, objectTree, Options);

        /// <summary>Reads one object of type T from stream.</summary>
        public T Unpack(Stream stream) => global::MessagePack.MessagePackSerializer.Deserialize<T>(stream, Options);
    }
}
