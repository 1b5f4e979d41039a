// Stand-in for the OIDC identity provider (the sign-in service behind the App's OIDC sign-in).
// It serves one client and signs in one stand-in user without asking: discovery, authorize (a code
// for the stand-in user, sent to the client's redirect URI), token (an RS256-signed id_token with
// ext_id, first_name, last_name and email, checked against the PKCE verifier), userinfo and jwks.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Web;
using System.Web.Script.Serialization;

namespace Tormevo.OidcProvider
{
    public static class Program
    {
        private class Grant
        {
            public string Nonce, CodeChallenge, RedirectUri, Scope;
        }

        private static readonly JavaScriptSerializer Json = new JavaScriptSerializer();
        private static readonly RSACryptoServiceProvider Key = new RSACryptoServiceProvider(2048);
        private static readonly ConcurrentDictionary<string, Grant> Codes = new ConcurrentDictionary<string, Grant>();
        private static readonly ConcurrentDictionary<string, bool> AccessTokens = new ConcurrentDictionary<string, bool>();
        private static string Issuer, ClientId, RedirectUri;
        private static Dictionary<string, object> User;

        public static void Main(string[] args)
        {
            var settings = ConfigurationManager.AppSettings;
            Issuer = (args.FirstOrDefault() ?? settings["Issuer"]).TrimEnd('/');
            ClientId = settings["ClientId"];
            RedirectUri = settings["RedirectUri"];
            User = new Dictionary<string, object>
            {
                ["sub"] = settings["UserExtId"],
                ["ext_id"] = settings["UserExtId"],
                ["first_name"] = settings["UserFirstName"],
                ["last_name"] = settings["UserLastName"],
                ["email"] = settings["UserEmail"],
            };
            var listener = new HttpListener();
            listener.Prefixes.Add(Issuer + "/");
            listener.Start();
            Console.WriteLine("OIDC provider listening at " + Issuer);
            while (true)
            {
                var context = listener.GetContext();
                try { Answer(context); }
                catch (Exception ex) { Send(context, 500, new { error = "server_error", error_description = ex.Message }); }
            }
        }

        private static void Answer(HttpListenerContext context)
        {
            var request = context.Request;
            // Any HTTP method reaches every path here, whereas OAuth 2.0 has clients call the
            // token endpoint with POST, so this stub also answers a GET there.
            switch (request.Url.AbsolutePath.TrimEnd('/'))
            {
                case "/.well-known/openid-configuration":
                    Send(context, 200, new Dictionary<string, object>
                    {
                        ["issuer"] = Issuer,
                        ["authorization_endpoint"] = Issuer + "/connect/authorize",
                        ["token_endpoint"] = Issuer + "/connect/token",
                        ["userinfo_endpoint"] = Issuer + "/connect/userinfo",
                        ["jwks_uri"] = Issuer + "/.well-known/jwks",
                        ["response_types_supported"] = new[] { "code" },
                        ["grant_types_supported"] = new[] { "authorization_code" },
                        ["subject_types_supported"] = new[] { "public" },
                        ["id_token_signing_alg_values_supported"] = new[] { "RS256" },
                        ["code_challenge_methods_supported"] = new[] { "S256" },
                        ["scopes_supported"] = new[] { "openid", "profile", "api.full-access", "offline_access" },
                    });
                    break;
                case "/.well-known/jwks":
                    var p = Key.ExportParameters(false);
                    Send(context, 200, new { keys = new[] { new { kty = "RSA", use = "sig", alg = "RS256", kid = KeyId(), n = Base64Url(p.Modulus), e = Base64Url(p.Exponent) } } });
                    break;
                case "/connect/authorize":
                    Authorize(context, request.QueryString);
                    break;
                case "/connect/token":
                    using (var reader = new System.IO.StreamReader(request.InputStream, Encoding.UTF8))
                        Token(context, HttpUtility.ParseQueryString(reader.ReadToEnd()));
                    break;
                case "/connect/userinfo":
                    var bearer = (request.Headers["Authorization"] ?? "").Replace("Bearer ", "");
                    // Access tokens are never removed from AccessTokens, so userinfo keeps
                    // accepting one long after the 3600 seconds that expires_in announces; an
                    // OAuth 2.0 provider rejects a token once it has expired.
                    if (AccessTokens.ContainsKey(bearer)) Send(context, 200, User);
                    else Send(context, 401, new { error = "invalid_token" });
                    break;
                default:
                    Send(context, 404, new { error = "not_found" });
                    break;
            }
        }

        /// <summary>Signs the stand-in user in at once: the redirect URI gets a code (and the client's state).</summary>
        private static void Authorize(HttpListenerContext context, System.Collections.Specialized.NameValueCollection query)
        {
            if (query["client_id"] != ClientId || query["redirect_uri"] != RedirectUri || query["response_type"] != "code")
            {
                Send(context, 400, new { error = "invalid_request", error_description = "unknown client, redirect URI or response type" });
                return;
            }
            var code = Guid.NewGuid().ToString("N");
            Codes[code] = new Grant { Nonce = query["nonce"], CodeChallenge = query["code_challenge"], RedirectUri = query["redirect_uri"], Scope = query["scope"] };
            var target = RedirectUri + "?code=" + code + "&scope=" + Uri.EscapeDataString(query["scope"] ?? "") +
                         (query["state"] == null ? "" : "&state=" + Uri.EscapeDataString(query["state"])) + "&iss=" + Uri.EscapeDataString(Issuer);
            context.Response.Redirect(target);
            context.Response.Close();
        }

        /// <summary>Trades a code once for tokens, when the redirect URI and the PKCE verifier fit the code's request.</summary>
        private static void Token(HttpListenerContext context, System.Collections.Specialized.NameValueCollection form)
        {
            Grant grant;
            // No client secret or client authentication is asked for, and when the authorize
            // request sent no code_challenge, the code_verifier is not checked at all.
            if (form["grant_type"] != "authorization_code" || form["client_id"] != ClientId || !Codes.TryRemove(form["code"] ?? "", out grant) ||
                grant.RedirectUri != form["redirect_uri"] ||
                (grant.CodeChallenge != null && grant.CodeChallenge != Base64Url(SHA256.Create().ComputeHash(Encoding.ASCII.GetBytes(form["code_verifier"] ?? "")))))
            {
                Send(context, 400, new { error = "invalid_grant" });
                return;
            }
            var now = (long)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalSeconds;
            var claims = new Dictionary<string, object>(User) { ["iss"] = Issuer, ["aud"] = ClientId, ["iat"] = now, ["nbf"] = now, ["exp"] = now + 3600 };
            if (grant.Nonce != null) claims["nonce"] = grant.Nonce;
            var accessToken = Guid.NewGuid().ToString("N");
            AccessTokens[accessToken] = true;
            Send(context, 200, new { access_token = accessToken, token_type = "Bearer", expires_in = 3600, scope = grant.Scope, id_token = SignedJwt(claims) });
        }

        private static string SignedJwt(Dictionary<string, object> claims)
        {
            var header = new Dictionary<string, object> { ["alg"] = "RS256", ["typ"] = "JWT", ["kid"] = KeyId() };
            var body = Base64Url(Encoding.UTF8.GetBytes(Json.Serialize(header))) + "." + Base64Url(Encoding.UTF8.GetBytes(Json.Serialize(claims)));
            return body + "." + Base64Url(Key.SignData(Encoding.ASCII.GetBytes(body), CryptoConfig.MapNameToOID("SHA256")));
        }

        private static string KeyId() => Base64Url(SHA256.Create().ComputeHash(Key.ExportParameters(false).Modulus)).Substring(0, 16);

        private static string Base64Url(byte[] data) => Convert.ToBase64String(data).TrimEnd('=').Replace('+', '-').Replace('/', '_');

        private static void Send(HttpListenerContext context, int status, object answer)
        {
            var bytes = Encoding.UTF8.GetBytes(Json.Serialize(answer));
            context.Response.StatusCode = status;
            context.Response.ContentType = "application/json";
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }
    }
}
