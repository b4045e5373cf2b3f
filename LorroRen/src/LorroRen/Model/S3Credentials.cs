namespace LorroRen.Model
{
    /// <summary>
    /// GetAmazonCredentials' reply: where the settings files (bucketName) and device photos
    /// (photoBucketName) are kept, and the keys to reach them.
    /// </summary>
    public class S3Credentials
    {
        public string serviceURL { get; set; }
        public string accessKey { get; set; }
        public string secretKey { get; set; }
        public string bucketName { get; set; }
        public string photoBucketName { get; set; }
    }
}
