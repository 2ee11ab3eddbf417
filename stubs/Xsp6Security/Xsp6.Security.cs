// Stand-in for Mono.Security as the copy of Debian's xsp4 4.2 that start.sh runs on Mono 6 sees
// it: the TLS types xsp4 was built against, which Mono no longer ships (only xsp4's https path
// uses them, and here it refuses), and the other Mono.Security types xsp4 uses, forwarded to
// Mono.Security.
using System;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

[assembly: AssemblyVersion("4.0.0.0")]
[assembly: TypeForwardedTo(typeof(Mono.Security.Authenticode.PrivateKey))]
[assembly: TypeForwardedTo(typeof(Mono.Security.X509.Extensions.ExtendedKeyUsageExtension))]
[assembly: TypeForwardedTo(typeof(Mono.Security.X509.Extensions.KeyUsageExtension))]
[assembly: TypeForwardedTo(typeof(Mono.Security.X509.Extensions.KeyUsages))]
[assembly: TypeForwardedTo(typeof(Mono.Security.X509.Extensions.NetscapeCertTypeExtension))]
[assembly: TypeForwardedTo(typeof(Mono.Security.X509.PKCS12))]
[assembly: TypeForwardedTo(typeof(Mono.Security.X509.X509Certificate))]
[assembly: TypeForwardedTo(typeof(Mono.Security.X509.X509CertificateCollection))]
[assembly: TypeForwardedTo(typeof(Mono.Security.X509.X509Extension))]
[assembly: TypeForwardedTo(typeof(Mono.Security.X509.X509ExtensionCollection))]

namespace Mono.Security.Protocol.Tls {
  [Flags]
  public enum SecurityProtocolType { Default = -1073741824, Ssl2 = 12, Ssl3 = 48, Tls = 192 }

  public delegate AsymmetricAlgorithm PrivateKeySelectionCallback(X509Certificate certificate, string targetHost);

  public delegate bool CertificateValidationCallback(X509Certificate certificate, int[] certificateErrors);

  public abstract class SslStreamBase : Stream {
    public int CipherStrength { get { return 0; } }
    public int KeyExchangeStrength { get { return 0; } }
  }

  public class SslServerStream : SslStreamBase {
    public SslServerStream(Stream stream, X509Certificate certificate, bool clientCertificateRequired, bool requestClientCertificate) {
      // Throws where Mono's SslServerStream would wrap the stream to run the server side of a TLS
      // handshake, so no SslServerStream, or subclass of it, is ever built and its stream members
      // below are never reached.
      throw new NotSupportedException("https is not available");
    }

    public PrivateKeySelectionCallback PrivateKeyCertSelectionDelegate { get; set; }
    public CertificateValidationCallback ClientCertValidationDelegate { get; set; }
    public override bool CanRead { get { return false; } }
    public override bool CanSeek { get { return false; } }
    public override bool CanWrite { get { return false; } }
    public override long Length { get { throw new NotSupportedException(); } }
    public override long Position { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
    public override void Flush() { }
    public override int Read(byte[] buffer, int offset, int count) { throw new NotSupportedException(); }
    public override long Seek(long offset, SeekOrigin origin) { throw new NotSupportedException(); }
    public override void SetLength(long value) { throw new NotSupportedException(); }
    public override void Write(byte[] buffer, int offset, int count) { throw new NotSupportedException(); }
  }
}
