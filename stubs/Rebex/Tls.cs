// Stand-in for the Rebex TLS and certificate types (Rebex.Net TLS settings, Rebex.Security.Certificates):
// the members the suite calls, built on the system's TLS (SslStream, by way of FluentFTP) and X509 classes.
using System;
using System.Net.Security;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;
using Rebex.Security.Certificates;

namespace Rebex.Net
{
    [Flags]
    public enum TlsVersion { None = 0, SSL30 = 1, Tls10 = 2, Tls11 = 4, Tls12 = 8, All = 0xFFFF }

    /// <summary>
    /// Cipher-suite choices as the settings store them. The system's TLS on .NET Framework picks the
    /// suites itself, so this choice is kept and logged but not applied.
    /// </summary>
    [Flags]
    public enum TlsCipherSuite : long { None = 0, ModernSuites = 0x00F00000L, All = 0xFFFFFFFFL }

    public enum TlsDebugLevel { None = 0, Verbose = 1 }

    public enum TlsCertificateAcceptance { Accept, Bad, Expired, Revoked, UnknownAuthority, Other }

    /// <summary>The TLS connection whose server certificate is being verified.</summary>
    public sealed class TlsSocket
    {
        internal TlsSocket() { }
    }

    public interface ICertificateVerifier
    {
        TlsCertificateAcceptance Verify(TlsSocket socket, string commonName, CertificateChain certificateChain);
    }

    public class TlsParameters
    {
        public TlsCipherSuite AllowedSuites { get; set; } = TlsCipherSuite.All;
        public string CommonName { get; set; }
        public TlsVersion Version { get; set; } = TlsVersion.Tls10 | TlsVersion.Tls11 | TlsVersion.Tls12;
        public ICertificateVerifier CertificateVerifier { get; set; }

        internal SslProtocols Protocols
        {
            get
            {
                SslProtocols p = SslProtocols.None;
#pragma warning disable 618
                if ((Version & TlsVersion.SSL30) != 0) p |= SslProtocols.Ssl3;
#pragma warning restore 618
                if ((Version & TlsVersion.Tls10) != 0) p |= SslProtocols.Tls;
                if ((Version & TlsVersion.Tls11) != 0) p |= SslProtocols.Tls11;
                if ((Version & TlsVersion.Tls12) != 0) p |= SslProtocols.Tls12;
                return p;
            }
        }

        /// <summary>Accepts the server's certificate through the verifier, or when the system finds no fault.</summary>
        internal bool Accept(X509Certificate certificate, SslPolicyErrors errors, string host)
        {
            if (CertificateVerifier == null) return errors == SslPolicyErrors.None;
            var chain = new CertificateChain(new X509Certificate2(certificate));
            return CertificateVerifier.Verify(new TlsSocket(), CommonName ?? host, chain) == TlsCertificateAcceptance.Accept;
        }
    }
}

namespace Rebex.Security.Certificates
{
    public enum ValidationOptions { None = 0 }

    [Flags]
    public enum ValidationStatus
    {
        TimeNotValid = 1, Revoked = 2, UnknownCA = 4, RootNotTrusted = 8, IncompleteChain = 16,
        Malformed = 32, CnNotMatch = 64, UnknownError = 128
    }

    public class ValidationResult
    {
        internal ValidationResult(ValidationStatus status, int errorCode) { Status = status; ErrorCode = errorCode; }
        public bool Valid { get { return Status == 0; } }
        public ValidationStatus Status { get; private set; }
        public int ErrorCode { get; private set; }
    }

    public class Certificate
    {
        private readonly X509Certificate2 m_Cert;
        internal Certificate(X509Certificate2 cert) { m_Cert = cert; }
        public string GetSubjectName() { return m_Cert.Subject; }
        public string GetIssuerName() { return m_Cert.Issuer; }
        public DateTime GetEffectiveDate() { return m_Cert.NotBefore; }
        public DateTime GetExpirationDate() { return m_Cert.NotAfter; }
        internal X509Certificate2 X509 { get { return m_Cert; } }
    }

    /// <summary>The server's certificate and the chain the system builds up to a root.</summary>
    public class CertificateChain
    {
        private readonly X509Chain m_Chain = new X509Chain();
        private readonly Certificate m_Leaf;

        internal CertificateChain(X509Certificate2 leaf)
        {
            m_Leaf = new Certificate(leaf);
            m_Chain.ChainPolicy.RevocationMode = X509RevocationMode.NoCheck;
            m_Chain.Build(leaf);
        }

        public Certificate this[int index]
        {
            get { return index == 0 ? m_Leaf : new Certificate(m_Chain.ChainElements[index].Certificate); }
        }

        /// <summary>Checks the chain's trust and dates and that the certificate names commonName.</summary>
        public ValidationResult Validate(string commonName, ValidationOptions options)
        {
            // Rebex's validation options can relax these checks, but this stub ignores the options
            // argument. Also, the chain was built with revocation checking turned off, so no
            // revocation lookup ever sets Revoked here.
            ValidationStatus status = 0;
            int errorCode = 0;
            foreach (X509ChainStatus s in m_Chain.ChainStatus)
            {
                switch (s.Status)
                {
                    case X509ChainStatusFlags.NoError: break;
                    case X509ChainStatusFlags.NotTimeValid: case X509ChainStatusFlags.NotTimeNested: status |= ValidationStatus.TimeNotValid; break;
                    case X509ChainStatusFlags.Revoked: status |= ValidationStatus.Revoked; break;
                    case X509ChainStatusFlags.UntrustedRoot: status |= ValidationStatus.RootNotTrusted; break;
                    case X509ChainStatusFlags.PartialChain: status |= ValidationStatus.IncompleteChain; break;
                    case X509ChainStatusFlags.NotSignatureValid: case X509ChainStatusFlags.InvalidExtension:
                    case X509ChainStatusFlags.InvalidBasicConstraints: status |= ValidationStatus.Malformed; break;
                    default: status |= ValidationStatus.UnknownError; errorCode = (int)s.Status; break;
                }
            }
            if (!string.IsNullOrEmpty(commonName) &&
                !string.Equals(m_Leaf.X509.GetNameInfo(X509NameType.DnsName, false), commonName, StringComparison.OrdinalIgnoreCase))
                status |= ValidationStatus.CnNotMatch;
            return new ValidationResult(status, errorCode);
        }
    }
}
